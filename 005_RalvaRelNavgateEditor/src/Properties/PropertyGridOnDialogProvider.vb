' Opens the editing dialog that matches a selected property's concrete type and, when the user
' accepts, writes the dialog's result back into that property. PropertyGridOnDialog is the single
' entry point. It dispatches on the exact runtime type to one private handler per kind. Each
' handler seeds its dialog from the property, and from that property's or its Parent's
' IRelationProvider table numbers where one exists, before showing it. The Boolean result tells
' the caller whether anything was accepted. Procedure properties instead move the caret in the
' given editor and always report False.
Imports RalvaRel.Navgate.Editor.Properties
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Namespace Properties

    Public NotInheritable Class PropertyGridOnDialogProvider

        ''' <summary>
        ''' Matching uses GetType Is, so only the exact listed types are handled. A subclass of any
        ''' of them falls through and returns False, as does any other property type. prop must not
        ''' be Nothing because GetType is called on it, while calEditor is only read for procedure
        ''' properties.
        ''' </summary>
        Public Shared Function PropertyGridOnDialog(prop As CALObject.Properties.IProperty, calEditor As CALEditor) As Boolean
            If prop.GetType Is GetType(CALObject.Properties.PropertyCaption) Then
                Return CaptionGridOnDialog(CType(prop, CALObject.Properties.PropertyCaption))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyRelation) Then
                Return RelationGridOnDialog(CType(prop, CALObject.Properties.PropertyRelation))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyFieldList) Then
                Return FieldListGridOnDialog(CType(prop, CALObject.Properties.PropertyFieldList))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyCalcFormula) Then
                Return CalcFormulaGridOnDialog(CType(prop, CALObject.Properties.PropertyCalcFormula))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyPermissions) Then
                Return PermissionsGridOnDialog(CType(prop, CALObject.Properties.PropertyPermissions))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyLink) Then
                Return LinkGridOnDialog(CType(prop, CALObject.Properties.PropertyLink))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyView) Then
                Return ViewGridOnDialog(CType(prop, CALObject.Properties.PropertyView))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyProcedure) Then
                Return ProcedureGridOnDialog(CType(prop, CALObject.Properties.PropertyProcedure), calEditor)
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyAccessByPermission) Then
                Return AccessByPermissionGridOnDialog(CType(prop, CALObject.Properties.PropertyAccessByPermission))
            ElseIf prop.GetType Is GetType(CALObject.Properties.PropertyNamespace) Then
                Return NamespaceGridOnDialog(CType(prop, CALObject.Properties.PropertyNamespace))
            End If
            Return False
        End Function

        ''' <summary>
        ''' The dialog is seeded with the whole property. On acceptance the existing Captions
        ''' collection is emptied and refilled item by item rather than replaced, so any other
        ''' holder of that same Captions object sees the new captions. A cancelled dialog leaves the
        ''' captions untouched.
        ''' </summary>
        Private Shared Function CaptionGridOnDialog(propertyCaption As CALObject.Properties.PropertyCaption) As Boolean
            Dim captionDialog As New CaptionDialog
            captionDialog.PropertyCaption = propertyCaption

            If captionDialog.ShowDialog Then
                Dim captions As CALObject.Captions
                Dim caption As CALObject.Caption
                captions = captionDialog.ObjectsCaptions()
                propertyCaption.Captions.Items.Clear()
                For Each caption In captions.Items
                    propertyCaption.Captions.Items.Add(caption)
                Next
                Return True
            End If
            Return False
        End Function

        Private Shared Function RelationGridOnDialog(propertyRelation As CALObject.Properties.PropertyRelation) As Boolean
            Dim relationsDialog As New RelationWindow
            relationsDialog.PropertyRelation = propertyRelation
            Dim relationProvider As CALObject.IRelationProvider
            ' Table context comes from the property's Parent. When the parent does not implement
            ' IRelationProvider, FilterTableNo keeps whatever default the window has.
            relationProvider = TryCast(propertyRelation.Parent, CALObject.IRelationProvider)
            If Not relationProvider Is Nothing Then
                relationsDialog.FilterTableNo = relationProvider.FilterTableNo
            End If

            If relationsDialog.ShowDialog Then
                propertyRelation.Relations = relationsDialog.Relations
                Return True
            End If
            Return False
        End Function

        Private Shared Function LinkGridOnDialog(propertyLink As CALObject.Properties.PropertyLink) As Boolean
            ' Current filters are handed in before showing and read back only on acceptance, so a
            ' cancelled dialog leaves propertyLink.Filters as it was.
            Dim filtersDialog As New FilterWindow(True)
            filtersDialog.Filters = propertyLink.Filters

            Dim relationProvider As CALObject.IRelationProvider

            ' Unlike the other handlers, the provider is looked up on the link property itself
            ' rather than on its Parent, and both the related and the filter table numbers are
            ' passed to the window.
            relationProvider = TryCast(propertyLink, CALObject.IRelationProvider)
            If Not relationProvider Is Nothing Then
                filtersDialog.RelatedTableNo = relationProvider.RelatedTableNo
                filtersDialog.FilterTableNo = relationProvider.FilterTableNo
            End If

            If filtersDialog.ShowDialog Then
                propertyLink.Filters = filtersDialog.Filters
                Return True
            End If
            Return False
        End Function

        Private Shared Function FieldListGridOnDialog(propertyFieldList As CALObject.Properties.PropertyFieldList) As Boolean
            Dim fieldListDialog As New FieldListWindow
            fieldListDialog.PropertyFieldList = propertyFieldList
            Dim relationProvider As CALObject.IRelationProvider
            relationProvider = TryCast(propertyFieldList.Parent, CALObject.IRelationProvider)
            If Not relationProvider Is Nothing Then
                ' The field list is offered against the parent's RelatedTableNo, not its
                ' FilterTableNo.
                fieldListDialog.TableNo = relationProvider.RelatedTableNo
            End If
            If fieldListDialog.ShowDialog Then
                propertyFieldList.Fields = fieldListDialog.Fields
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Unlike the captions and namespaces handlers, nothing is copied item by item here: the
        ''' result is taken as the dialog's PropertyCalcFormula object as a whole, and True is
        ''' returned only when the dialog reports acceptance.
        ''' </summary>
        Private Shared Function CalcFormulaGridOnDialog(ByRef propertyCalcFormula As CALObject.Properties.PropertyCalcFormula) As Boolean
            Dim calcFormulaDialog As New CalcFormulaDialog
            calcFormulaDialog.PropertyCalcFormula = propertyCalcFormula

            If calcFormulaDialog.ShowDialog Then
                propertyCalcFormula = calcFormulaDialog.PropertyCalcFormula
                Return True
            End If
            Return False
        End Function

        Private Shared Function PermissionsGridOnDialog(propertyPermissions As CALObject.Properties.PropertyPermissions) As Boolean
            Dim permissionsDialog As New PermissionsWindow
            permissionsDialog.PropertyPermissions = propertyPermissions
            If permissionsDialog.ShowDialog Then
                ' On acceptance the permissions are replaced wholesale with the dialog's
                ' Permissions rather than merged.
                propertyPermissions.Permissions = permissionsDialog.Permissions
                Return True
            End If
            Return False
        End Function

        Private Shared Function ViewGridOnDialog(ByRef propertyView As CALObject.Properties.PropertyView) As Boolean
            Dim viewDialog As New TableViewDialog
            viewDialog.PropertyView = propertyView
            Dim relationProvider As CALObject.IRelationProvider
            ' Same parent lookup as for field lists: the view dialog gets the parent's
            ' RelatedTableNo when the parent is an IRelationProvider, otherwise TableNo keeps the
            ' dialog's default.
            relationProvider = TryCast(propertyView.Parent, CALObject.IRelationProvider)
            If Not relationProvider Is Nothing Then
                viewDialog.TableNo = relationProvider.RelatedTableNo
            End If
            If viewDialog.ShowDialog Then
                propertyView = viewDialog.PropertyView
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' No dialog is shown for procedures. Instead the editor caret is moved to the start of the
        ''' procedure's code so it can be edited in place. The procedure's CodeRange start is
        ''' preferred. If there is no procedure or no start location there, the property's own Range
        ''' start is used, and if that is Nothing too, nothing happens. The result is always False,
        ''' so callers never treat this as an accepted edit.
        ''' </summary>
        Private Shared Function ProcedureGridOnDialog(propertyProcedure As CALObject.Properties.PropertyProcedure, calEditor As CALEditor) As Boolean
            Dim loc As Navigate.Location = Nothing
            If Not IsNothing(propertyProcedure.Procedure) Then
                If Not IsNothing(propertyProcedure.Procedure.CodeRange.StartLocation) Then
                    loc = propertyProcedure.Procedure.CodeRange.StartLocation
                End If
            End If
            If IsNothing(loc) Then
                loc = propertyProcedure.Range.StartLocation
            End If
            If Not IsNothing(loc) Then
                CALFunctions.GotoLocation(calEditor.CALSyntaxEditor, loc.Position)
            End If

            Return False
        End Function

        Private Shared Function AccessByPermissionGridOnDialog(ByRef propertyAccessByPermission As CALObject.Properties.PropertyAccessByPermission) As Boolean
            Dim accessByPermissionDialog As New AccessByPermissionDialog
            accessByPermissionDialog.PropertyAccessByPermission = propertyAccessByPermission

            If accessByPermissionDialog.ShowDialog Then
                propertyAccessByPermission = accessByPermissionDialog.PropertyAccessByPermission
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Mirrors the captions handler: the existing Namespaces object is kept and its
        ''' XmlNamespaces list is cleared and refilled from the dialog's result, so references to
        ''' that object stay valid.
        ''' </summary>
        Private Shared Function NamespaceGridOnDialog(propertyNamespace As CALObject.Properties.PropertyNamespace) As Boolean
            Dim namespacesDialog As New NamespaceDialog
            namespacesDialog.PropertyNamespace = propertyNamespace
            If namespacesDialog.ShowDialog Then
                Dim namespaces As CALObject.Namespaces
                Dim namespaceObj As CALObject.XmlNamespace
                namespaces = namespacesDialog.ObjectsNamespaces()
                propertyNamespace.Namespaces.XmlNamespaces.Clear()
                For Each namespaceObj In namespaces.XmlNamespaces
                    propertyNamespace.Namespaces.XmlNamespaces.Add(namespaceObj)
                Next
                Return True
            End If
            Return False
        End Function

    End Class
End Namespace

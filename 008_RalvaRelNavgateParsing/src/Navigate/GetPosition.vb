' Resolves a dotted path such as "x0.o2.z1" to the source Position of the node it names inside a
' parsed object. Each segment is one letter that picks a child collection, followed by the index
' passed to that collection. The public entry point drops the first segment. Each private overload
' then peels one segment with SplitPath and recurses into the chosen child, so control moves
' through properties, sections, elements, procedures and variables. When the path runs out, the
' current node's start position is returned, and a letter the current node does not accept yields
' Nothing.
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Elements

Namespace Navigate

    Public NotInheritable Class GetPosition

        Public Shared Function Position(calObject As Obj, path As String) As Position
            Dim ix As Integer
            Dim elementName As String = Nothing
            Dim subPath As String = Nothing
            ' The first segment is discarded by writing the remainder back into path, so only what
            ' follows it is navigated; a one-segment path returns the object's own start.
            SplitPath(path, elementName, ix, path)

            If path = "" Then
                Return calObject.Range.StartLocation.Position
            End If
            SplitPath(path, elementName, ix, subPath)
            ' The letters o, l, j and i pick properties, sections, procedures and variables; the
            ' indexed child and the rest of the path go to the overload that matches the child's
            ' type.
            If elementName = "o" Then
                Return GetPosition.Position(calObject.Properties(ix), subPath)
            End If
            If elementName = "l" Then
                Return GetPosition.Position(calObject.Sections(ix), subPath)
            End If
            If elementName = "j" Then
                Return GetPosition.Position(calObject.Procedures(ix), subPath)
            End If
            If elementName = "i" Then
                Return GetPosition.Position(calObject.Variables(ix), subPath)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Only i and l lead deeper from a property, and each assumes the property's runtime type:
        ''' i needs a PropertyProcedure and l a PropertyContainer, otherwise CType throws.
        ''' </summary>
        Private Shared Function Position(prop As IProperty, path As String) As Position
            Dim ix As Integer
            Dim elementName As String = Nothing
            Dim subPath As String = Nothing

            If path = "" Then
                Return prop.Range.StartLocation.Position
            End If
            SplitPath(path, elementName, ix, subPath)
            If elementName = "i" Then
                Dim propertyProcedure = CType(prop, PropertyProcedure)
                Return Position(propertyProcedure.Procedure.Variables(ix), subPath)
            End If
            If elementName = "l" Then
                Dim propertyContainer = CType(prop, PropertyContainer)
                Return Position(propertyContainer.Sections(ix), subPath)
            End If
            Return Nothing
        End Function


        Private Shared Function Position(section As ISection, path As String) As Position
            Dim elemIx As Integer
            Dim elementName As String = Nothing
            Dim subPath As String = Nothing

            If path = "" Then
                Return section.Range.StartLocation.Position
            End If
            SplitPath(path, elementName, elemIx, subPath)
            ' A section leads only to its elements, through the letter z.
            If elementName = "z" Then
                Return GetPosition.Position(section.Elements(elemIx), subPath)
            End If
            Return Nothing
        End Function


        Private Shared Function Position(element As IElement, path As String) As Position
            Dim propIx As Integer
            Dim elementName As String = Nothing
            Dim subPath As String = Nothing

            If path = "" Then
                ' The position of the element's name is preferred, and the start of the element's
                ' full range is the fallback when no name range or name start is recorded.
                If element.NameRange Is Nothing OrElse element.NameRange.StartLocation Is Nothing Then
                    Return element.Range.StartLocation.Position
                End If
                Return element.NameRange.StartLocation.Position         'return position of element name
            End If
            SplitPath(path, elementName, propIx, subPath)
            If elementName = "o" Then
                Return GetPosition.Position(element.Properties(propIx), subPath)
            End If
            If elementName = "l" Then
                Return GetPosition.Position(element.Sections(propIx), subPath)
            End If
            Return Nothing
        End Function


        Private Shared Function Position(calProcedure As Procedure, path As String) As Position
            Dim variableIx As Integer
            Dim variableName As String = Nothing
            Dim subPath As String = Nothing

            If path = "" Then
                Return calProcedure.Range.StartLocation.Position
            End If
            SplitPath(path, variableName, variableIx, subPath)
            If variableName = "o" Then
                Return GetPosition.Position(calProcedure.Properties(variableIx), subPath)
            End If
            If variableName = "i" Then
                Return Position(calProcedure.Variables(variableIx), subPath)
            End If
            Return Nothing
        End Function


        Private Shared Function Position(propertyContainer As IPropertyContainer, path As String) As Position
            Dim propertyIx As Integer
            Dim propertyName As String = Nothing
            Dim subPath As String = Nothing

            If path = "" Then
                Return propertyContainer.Range.StartLocation.Position
            End If
            SplitPath(path, propertyName, propertyIx, subPath)
            If propertyName = "o" Then
                Return Position(propertyContainer.Properties(propertyIx), subPath)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Splits off one leading segment: name gets its first character, ix the digits between
        ''' that character and the first dot, and subPath everything after the dot. For "o12.z3" the
        ''' dot is at 4, so name is "o", ix is CInt("12") = 12 and subPath is "z3". A letter with no
        ''' digits after it, or a non-numeric index, makes CInt throw.
        ''' </summary>
        Private Shared Sub SplitPath(ByVal path As String, _
                              ByRef name As String, _
                              ByRef ix As Integer, _
                              ByRef subPath As String)
            Dim indexOfDot As Integer
            ' InStr is 1-based and returns 0 when there is no dot.
            indexOfDot = InStr(path, ".")
            If path = "" Then
                name = ""
                ix = 0
                subPath = ""
                Exit Sub
            End If
            ' Last segment: "z7" gives name "z", ix 7 and an empty subPath, which ends the
            ' recursion in the caller.
            If indexOfDot = 0 Then
                name = Left(path, 1)
                ix = CInt(Mid(path, 2))
                subPath = ""
                Exit Sub
            End If
            name = Left(path, 1)
            ix = CInt(Mid(path, 2, indexOfDot - 2))
            subPath = Mid(path, indexOfDot + 1)
        End Sub

    End Class

End Namespace

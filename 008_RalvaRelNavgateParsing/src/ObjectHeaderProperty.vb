' Checks that the property's text names a table the current object declares, and reports an error
' if it does not. Parse first registers the value as an identification token. It then searches by
' object type: table elements in two report sections, or elements of one source type in an XMLport
' section. Any match ends the check. Falling through adds an error on the token with the text
' appended.
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Parsing

Friend NotInheritable Class ObjectHeaderProperty
    Inherits PropertyBase

#Region " METHODS "

    Friend Overrides Sub Parse(ByVal parser As Parser)

        Dim section As ISection

        ' The token is registered before the search, so the error can point at it.
        Dim tok = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, ValueRange, Text)

        If parser.ActiveParseObject.Obj.ObjectType = ObjectType.Report Then

            section = parser.ActiveParseObject.Obj.GetSectionBySectionType(SectionType.EighthSectionId)

            If section IsNot Nothing Then
                For Each element In section.Elements
                    Dim tableElmt = DirectCast(element, TableElement)
                    ' Both names are upper-cased, so the match ignores case.
                    If tableElmt.TableName.ToUpper = Text.ToUpper Then
                        Return
                    End If
                Next
            End If

            ' This section is searched only when the previous one had no match.
            section = parser.ActiveParseObject.Obj.GetSectionBySectionType(SectionType.SecondSectionId)

            If section IsNot Nothing Then
                For Each element In section.Elements
                    Dim tableElmt = DirectCast(element, TableElement)
                    If tableElmt.TableName.ToUpper = Text.ToUpper Then
                        Return
                    End If
                Next
            End If

        End If

        If parser.ActiveParseObject.Obj.ObjectType = ObjectType.XMLport Then

            section = parser.ActiveParseObject.Obj.GetSectionBySectionType(SectionType.ZeroSectionId)

            If section IsNot Nothing Then
                For Each element In section.Elements
                    Dim itemElmt = DirectCast(element, XMLportElement)
                    ' Elements of other source types are skipped even if their table name matches.
                    If itemElmt.SourceType = StaticInitializer.awo("k^]SZ") Then
                        If itemElmt.TableName.ToUpper = Text.ToUpper Then
                            Return
                        End If
                    End If
                Next
            End If

        End If

        parser.AddError(tok, StaticInitializer.awo("") & Text)

    End Sub

#End Region

End Class

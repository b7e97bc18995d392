Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Namespace Global.___codefort

    Friend NotInheritable Class YesNoPropertyView : Inherits PropertyWrapper

        Private mPropertyYesNo As PropertyYesNo

#Region " Construction/Destruction "

        Public Sub New(ByVal prop2 As IProperty)
            MyBase.New(prop2)
            ' Throws InvalidCastException unless prop2 is a PropertyYesNo, so pass only yes/no
            ' properties.
            gj = DirectCast(prop2, PropertyYesNo)
        End Sub

#End Region

    End Class

End Namespace

' Exposes a yes/no property as an XML boolean string, reading its Value and writing through
' PropertyGridValue.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class YesNoPropertyView : Inherits PropertyWrapper

    Private mPropertyYesNo As PropertyYesNo

#Region " Construction/Destruction "

    Public Sub New(ByVal prop2 As IProperty)
        MyBase.New(prop2)
        ' DirectCast throws unless prop2 is a PropertyYesNo, so a wrong property kind fails here.
        mPropertyYesNo = DirectCast(prop2, PropertyYesNo)
    End Sub

#End Region

    ''' <summary>
    ''' The value as an XML boolean.
    ''' </summary>
    Public Overrides Property XmlValue As String
        Get
            ' XmlConvert yields lowercase "true" or "false".
            Return System.Xml.XmlConvert.ToString(CBool(mPropertyYesNo.Value))
        End Get
        Set(value As String)
            ' CBool parses text by VB rules, accepting "true" or "False"; unparseable text throws
            ' InvalidCastException.
            mPropertyYesNo.PropertyGridValue = CBool(value)
        End Set
    End Property

End Class


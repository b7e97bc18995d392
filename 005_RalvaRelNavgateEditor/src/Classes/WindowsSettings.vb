' Stores window layout values as string key/value pairs and moves them to and from an XML string.
' SaveWindowsPositions reads the dock site's pane sizes and the zoom level into the store.
' GetSettings serializes the store and SetSettings loads it back. RestoreWindowsPositions applies
' the stored sizes to the split containers.
Imports System.Windows
Imports System.Xml

Namespace Classes
    Friend NotInheritable Class WindowsSettings


#Region "Constructor"

        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        Private Property [Settings] As New Dictionary(Of String, String)

#End Region

#Region "interface IPersistent"

        ''' <summary>
        ''' Builds a Settings root with one element per key and the value in a Value attribute, so
        ''' every key must be a valid XML element name.
        ''' </summary>
        Public Function GetSettings() As String
            Dim xmlDocument As New XmlDocument
            Dim settingElement As XmlElement
            Dim settingNode As XmlNode


            xmlDocument.AppendChild(xmlDocument.CreateElement("Settings"))
            settingNode = xmlDocument.DocumentElement

            For Each key As String In Settings.Keys
                settingElement = xmlDocument.CreateElement(key)
                settingElement.SetAttribute("Value", Settings(key))
                settingNode.AppendChild(settingElement)
            Next

            Return xmlDocument.InnerXml

        End Function

        Public Sub SetSettings(xmlString As String)
            Dim xmlDocument As New XmlDocument
            Dim settingNode As XmlNode

            Try
                ' With no resolver, LoadXml cannot fetch external DTDs or entities.
                xmlDocument.XmlResolver = Nothing
                xmlDocument.LoadXml(xmlString)

                ' Malformed input, a missing Settings node or a child without a Value attribute
                ' throws and ends the loop, but settings read before the failure are kept.
                For Each settingNode In xmlDocument.SelectSingleNode("//Settings").ChildNodes
                    SetSetting(settingNode.Name, settingNode.Attributes("Value").Value)
                Next

            Catch ex As System.Exception
                'Errors may be expected when an applications setup changes from one version to another
                'Even though we would like to test the validity of the version by comparing the namespacename with 
                'a constant here, I still choose not to display the error this way; the user will not notice that relevant settings 
                'are missing anyway
            End Try

        End Sub

#End Region

        Public Sub SaveWindowsPositions()
            ' Children(1) is the second pane of each split container. Values are written in the
            ' current culture's number format, which GetDouble's conversion reads back the same
            ' way.
            SetSetting("RightContainer.Width", GlobalVariables.CALDockSite.SplitContainerProperties.Children(1).ActualWidth.ToString)
            SetSetting("BottomContainer.Height", GlobalVariables.CALDockSite.SplitContainerErrorList.Children(1).ActualHeight.ToString)
            SetSetting("ZoomLevel", GlobalVariables.ZoomLevel.ToString)
        End Sub

        Public Sub RestoreWindowsPositions()
            Dim rightWidth2 As Nullable(Of Double)
            Dim timelineHeight2 As Nullable(Of Double)
            Dim splitterStar As Double
            Dim stretchStar As Double
            Dim splitterStar2 As Double
            Dim stretchStar2 As Double

            rightWidth2 = GetDouble("RightContainer.Width")
            If rightWidth2.HasValue Then
                splitterStar = GlobalVariables.CALDockSite.ActualWidth
                stretchStar = GetDouble("RightContainer.Width")
                ' The first slot gets the rest of the size: a dock site 1000 wide with a stored
                ' 300 is resized to {700, 300}. When the stored size is not smaller than the
                ' whole, nothing changes.
                If splitterStar - stretchStar > 0 Then
                    GlobalVariables.CALDockSite.SplitContainerProperties.ResizeSlots(New Double() {splitterStar - stretchStar, stretchStar})
                End If
            End If

            timelineHeight2 = GetDouble("BottomContainer.Height")
            If timelineHeight2.HasValue Then
                splitterStar2 = GlobalVariables.CALDockSite.ActualHeight
                stretchStar2 = GetDouble("BottomContainer.Height")
                If splitterStar2 - stretchStar2 > 0 Then
                    GlobalVariables.CALDockSite.SplitContainerErrorList.ResizeSlots(New Double() {splitterStar2 - stretchStar2, stretchStar2})
                End If
            End If

            timelineHeight2 = GetDouble("ZoomLevel")
            If timelineHeight2.HasValue Then
                GlobalVariables.ZoomLevel = GetDouble("ZoomLevel")
            End If

        End Sub

#Region "Methods"

        Private Sub SetSetting(key As String, value As String)
            If Settings.ContainsKey(key) Then
                Settings(key) = value
            Else
                Settings.Add(key, value)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for a missing key; a stored value that is not a number throws
        ''' InvalidCastException.
        ''' </summary>
        Private Function GetDouble(key As String) As Nullable(Of Double)
            If Settings.ContainsKey(key) Then
                Return CType(Settings(key), Double)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' No ZoomLevel default is set, so applying the defaults leaves the zoom unchanged.
        ''' </summary>
        Private Sub SetDefaults()
            SetSetting("RightContainer.Width", "300")
            SetSetting("BottomContainer.Height", "200")
        End Sub

        Public Shared Sub SetDefaultWindowsSettings()
            ' A fresh instance is used so the defaults reach the layout without changing
            ' UserWindowsSettings.
            Dim windowsSettings As New WindowsSettings

            windowsSettings.SetDefaults()
            windowsSettings.RestoreWindowsPositions()
        End Sub

#End Region

    End Class
End Namespace

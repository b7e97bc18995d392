Imports System.Windows

' The property grid style of PropertyGridPanel lives in this assembly's themes/Generic.xaml.
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>

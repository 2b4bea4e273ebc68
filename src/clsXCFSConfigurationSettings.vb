Imports System.Xml

Public Class clsXCFSConfigurationSettings

    Const sectionTag As String = "settings"
    Public Filename As String = ""

    ' Constructor
    Public Sub New()
        MyBase.New()

        ' The file sits next to the assembly that called this constructor, e.g. App.exe gives
        ' App.exe.settings.xml, named by the assembly's file path.
        Filename = Reflection.Assembly.GetCallingAssembly.Location + ".settings.xml"
        ' 10 is only the initial capacity; the table grows as keys are added.
        settings = New Hashtable(10)

    End Sub

    Private Sub FileCheckExists()
        ' If there's no file yet, create a template file

        If Not IO.File.Exists(Filename) Then
            ' The template gives FileRead a settings element to search, so an empty file still
            ' parses.
            Try
                Dim fs As New IO.StreamWriter(IO.File.Open(Filename, IO.FileMode.Create))

                fs.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
                fs.WriteLine("<configuration>")
                fs.WriteLine("  <settings>")
                fs.WriteLine("    <!--   User application and configured property settings go here.-->")
                fs.WriteLine("    <!--   Example: <add key=""settingName"" value=""settingValue""/> -->")
                fs.WriteLine("  </settings>")
                fs.WriteLine("</configuration>")

                fs.Close()
            Catch e As Exception
                Dim msgText As String
                msgText = "Error opening file '" + Filename + " for write-access: " + e.ToString
                MsgBox(msgText, MsgBoxStyle.Critical)
            End Try
        End If
    End Sub

    Public Sub FileRead()
        Dim XMLDoc As New XmlDocument()

        ' If there's no file yet, create a template file
        FileCheckExists()

        ' Read the file contents
        Dim fs As New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
        Try
            XMLDoc.Load(New XmlTextReader(fs))
        Catch e As Exception
            Dim msgText As String
            msgText = "Error opening file '" + Filename + " for reading: " + e.ToString
            MsgBox(msgText, MsgBoxStyle.Critical)
            fs.Close()
            Exit Sub
        End Try
        fs.Close()

        ' Get all settings
        Dim XMLsys As XmlNode
        Dim XMLvar As XmlNode
        Dim allSettings As XmlNodeList = XMLDoc.GetElementsByTagName(sectionTag)
        Dim XMLAttribs As XmlAttributeCollection

        ' and fill the settings hashtable
        For Each XMLsys In allSettings
            For Each XMLvar In XMLsys.ChildNodes
                If XMLvar.NodeType = XmlNodeType.Element Then
                    XMLAttribs = XMLvar.Attributes
                    ' A duplicate key, in the file or from an earlier FileRead on this instance,
                    ' makes Hashtable.Add throw. An element lacking a key or value attribute also
                    ' throws. Neither is caught here.
                    settings.Add(XMLAttribs.ItemOf("key").Value, XMLAttribs.ItemOf("value").Value)
                End If
            Next XMLvar
        Next XMLsys
    End Sub

    Public Sub FileWrite()
        Dim XMLDoc As New XmlDocument()

        ' Read the file contents
        Dim fs As New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
        Try
            XMLDoc.Load(New XmlTextReader(fs))
        Catch e As Exception
            ' An unreadable file is replaced by the template, so the settings in memory are saved.
            XMLDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><configuration><settings /></configuration>")
        End Try
        fs.Close()

        ' A clone is used so removing matched keys leaves the live settings intact.
        Dim setcopy As Hashtable = settings.Clone()


        ' Search all settings and replace the values of those
        ' currently in memory, delete the keys that have
        ' replaced older values, so that all we'll be left with
        ' at the end of the iteration process will be new keys/values

        Dim XMLsys As XmlNode
        Dim XMLvar As XmlNode
        Dim allSettings As XmlNodeList = XMLDoc.GetElementsByTagName(sectionTag)
        Dim XMLAttribs As XmlAttributeCollection

        For Each XMLsys In allSettings
            For Each XMLvar In XMLsys.ChildNodes
                If XMLvar.NodeType = XmlNodeType.Element Then
                    XMLAttribs = XMLvar.Attributes
                    ' Keys found in the file keep their position and get the in-memory value. Each
                    ' match is removed from setcopy, so only keys not yet saved reach the append
                    ' loop below.
                    If setcopy.ContainsKey(XMLAttribs.ItemOf("key").Value) Then
                        XMLAttribs.ItemOf("value").Value = setcopy.Item(XMLAttribs.ItemOf("key").Value)
                        setcopy.Remove(XMLAttribs.ItemOf("key").Value)
                    End If
                End If
            Next XMLvar

            ' whatever remains now is a new key that hasn't been saved yet
            Dim entry As DictionaryEntry
            For Each entry In setcopy
                Dim newNode As XmlElement = XMLDoc.CreateElement("add")
                newNode.SetAttribute("key", entry.Key)
                newNode.SetAttribute("value", entry.Value)
                XMLsys.AppendChild(newNode)
            Next

            ' empty the setcopy hashtable
            ' - not really needed, but better safe than sorry
            setcopy = New Hashtable
        Next XMLsys

        ' now save the document
        Try
            XMLDoc.Save(Filename)
        Catch e As Exception
            Dim msgText As String
            msgText = "Error writing to file '" + Filename + "': " + e.ToString
            MsgBox(msgText, MsgBoxStyle.Critical)
        End Try
    End Sub

    Default Public Property Item(ByVal ItemKey As String) As String
        Get
            ' A missing key returns Nothing rather than throwing.
            Return settings.Item(ItemKey)
        End Get
        Set(ByVal Value As String)
            ' Adds the key if absent, otherwise replaces it. Changes reach the file only through
            ' FileWrite.
            settings.Item(ItemKey) = Value
        End Set
    End Property
    Private settings As Hashtable

End Class

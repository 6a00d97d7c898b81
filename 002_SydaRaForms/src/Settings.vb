Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Public Class Settings

#Region " Properties "

     Private _PathToSettingsFile As String = ""
     ''' <summary>Gets or Sets the full path to the settings file.</summary>
     ''' <value>Default: Path of directory that contains the executable file + settings.xml.</value>
     ''' <remarks>When set, the internal reference to the XML file is garbage collected.</remarks>
     Public Property PathToSettingsFile() As String
          Get
               ' An empty path, including one set later, means the default file beside the
               ' executable.
               If _PathToSettingsFile = "" Then
                    _PathToSettingsFile = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "settings.xml")
               End If
               Return Me._PathToSettingsFile
          End Get
          Set(ByVal Path As String)
               _PathToSettingsFile = Path
               ' Clearing the cached document makes the next XDoc access load from the new
               ' path, so settings are never saved into a file loaded from the old one.
               _XDoc = Nothing
          End Set
     End Property

     Private _XDoc As XmlDocument
     ''' <summary>Gets the reference to the XML settings file.</summary>
     ''' <remarks>Internally calls this function to assign the XML document instance, creating
     ''' the file if it does not exist, and deleting the file if the file could not be parsed as XML.
     ''' The function attempts to load the file twice, creating a new file if the file could not be parsed as XML.</remarks>
     Private ReadOnly Property XDoc() As XmlDocument
          Get
               Dim Attempts As Integer = 0
               If _XDoc Is Nothing Then
                    Dim Loaded As Boolean = False
                    While Loaded = False
                         ' A new document is made on each pass so a failed partial load is
                         ' not reused.
                         _XDoc = New XmlDocument
                         Try
                              Dim FI As New FileInfo(PathToSettingsFile)
                              If Not FI.Exists Then
                                   'Make sure directory exists (will throw an error of there is
                                   'an invalid character in the path, etc.):
                                   Dim DI As New DirectoryInfo(Path.GetDirectoryName(FI.FullName))
                                   If Not DI.Exists Then DI.Create()
                                   Trace.WriteLine("Creating new settings file at '" & PathToSettingsFile & "'")
                                   Dim SW As StreamWriter = FI.CreateText
                                   SW.Write("<Settings></Settings>")
                                   SW.Flush()
                                   SW.Close()
                              End If
                              FI = Nothing
                         Catch ex As Exception
                              ' Any failure creating the directory or file stops the load at
                              ' once. Only bad XML gets a second attempt.
                              Throw New Exception("Could not create new settings file '" & Me.PathToSettingsFile & "': " & ex.Message)
                         End Try
                         Try
                              ' Counted before loading, so the first XmlException sees 1 and
                              ' deletes the file for one retry, and a second failure sees 2
                              ' and throws.
                              Attempts += 1
                              _XDoc.Load(PathToSettingsFile)
                              Loaded = True
                         Catch ex As XmlException
                              'An XmlException usually means the original XML header has been
                              'corrupted somehow, so the best thing to do is create a new
                              'settings file
                              If Attempts <= 1 Then
                                   ' Deleting the file means the next pass writes a fresh
                                   ' "<Settings></Settings>", so every stored setting is
                                   ' lost.
                                   Dim FI As New FileInfo(PathToSettingsFile)
                                   If FI.Exists Then
                                        FI.Delete()
                                   End If
                                   FI = Nothing
                                   'Loaded remains false, so the loop runs again to create another file
                              Else
                                   'We should only have to iterate once before loading is successful:
                                   Throw New Exception("The settings file contains invalid XML, which could not be reformatted.")
                              End If
                         Catch ex As Exception
                              ' Errors other than bad XML, such as access or IO failures, are
                              ' not retried.
                              Throw New Exception("Could not manage XML settings file: " & ex.Message)
                         End Try
                    End While
               End If
               Return _XDoc
          End Get
     End Property

#End Region

#Region " Public Functions "

     ''' <summary>Gets the value for a setting.</summary>
     ''' <value>Only properly formatted settings are returned.</value>
     Public Function GetSetting(ByVal S As [Enum], Optional ByVal DefaultValue As String = "") As String
          'RETURNS SETTING:
          Dim Value As String = ""
          'Setting name:
          Dim SettingName As String = S.ToString()
          Dim xNode As XmlNode
          Dim XChild As XmlNode
          ' Only direct children of the root are searched, and the first element with a
          ' matching name wins. Later duplicates are never read or updated.
          xNode = XDoc.DocumentElement
          'Loop through child nodes:
          For Each XChild In xNode.ChildNodes
               Select Case XChild.Name
                    Case SettingName
                         ' A setting that exists with empty text returns "", not
                         ' DefaultValue. The default is used only when no element has that
                         ' name.
                         Value = "" & XChild.InnerText()
                         'Out of loop:
                         GoTo Finish
                    Case Else
                         'Not valid setting; ignore:

               End Select
          Next
          Return DefaultValue
Finish:
          'RETURNS SETTING:
          Return Value
     End Function

     ''' <summary>
     ''' Updates the first matching element or appends a new one, then saves the whole
     ''' document. It returns False only when the element could not be created. A failed save
     ''' throws instead.
     ''' </summary>
     Public Function SetSetting(ByVal S As [Enum], ByVal ElementValue As String) As Boolean
          Dim ElementName As String = S.ToString
          Dim Success As Boolean = False
          Dim X As XmlNode, XChild As XmlNode
          Try
               Cursor.Current = Cursors.WaitCursor
               X = XDoc.DocumentElement
               'Loop through child nodes:
               For Each XChild In X.ChildNodes
                    Select Case XChild.Name
                         Case ElementName
                              XChild.InnerText = ElementValue
                              Success = True
                              GoTo Finish
                         Case Else
                              'Not valid setting; ignore.
                    End Select
               Next
Finish:
               If Not Success Then
                    'Setting does not exist; create it:
                    Try
                         ' The enum's ToString text must be a valid XML name. An undefined
                         ' value such as 5 gives "5", so CreateElement throws and the method
                         ' returns False without saving.
                         Dim XNew As XmlElement = XDoc.CreateElement(ElementName)
                         XNew.InnerText = ElementValue
                         X.AppendChild(XNew)
                         Success = True
                    Catch ex As System.Exception
                         Trace.WriteLine("Could not create new XML node for '" & ElementName & "': " & ex.Message)
                         Success = False
                    End Try
               End If
               If Success Then
                    Try
                         XDoc.Save(PathToSettingsFile)
                         Success = True
                    Catch ex As System.Exception
                         Throw New Exception("Could not save setting '" & ElementName & "': " & ex.Message)
                    End Try
               End If
          Finally
               ' Runs even when saving throws, so the wait cursor is always reset.
               Cursor.Current = Cursors.Default
          End Try
          Return Success
     End Function

#End Region

End Class

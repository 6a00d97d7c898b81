Namespace Objects
''' <summary>
''' Each setting is a child element of the root, named after the enum member and holding its value
''' as text.
''' </summary>
Public Class Settings
#Region " Properties "

  Private _PathToSettingsFile As String = ""
  Public Property PathToSettingsFile() As String
    Get
      ' This resolves to settings.xml in the program's folder. Setting an empty value also falls
      ' back to it.
      If _PathToSettingsFile = "" Then
        _PathToSettingsFile = IO.Path.Combine( _
          IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), _
          "settings.xml")
      End If
      Return Me._PathToSettingsFile
    End Get
    Set(ByVal Value As String)
      Me._PathToSettingsFile = Value
    End Set
  End Property
  Private _XDoc As Xml.XmlDocument
  ''' <summary>
  ''' The file is loaded once and cached, so a later change to PathToSettingsFile does not reload
  ''' it.
  ''' </summary>
  Private ReadOnly Property XDoc() As Xml.XmlDocument
    Get
      Dim attempts As Integer = 0
      Dim SkipNewCheck As Boolean
      If _XDoc Is Nothing Then

        Do Until SkipNewCheck
          ' Create new empty XML document
          _XDoc = New Xml.XmlDocument
          ' With no resolver, Load does not fetch external DTDs or entities.
          _XDoc.XmlResolver = Nothing

          ' Create new settings file if it does not exist, and load it into XmlDocument object
          Try
            Dim F As New System.IO.FileInfo(Me.PathToSettingsFile)
            ' A missing file, and its folder, is created with an empty Settings root so that Load
            ' always finds a document.
            If Not F.Exists Then
              Dim D As New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(F.FullName))
              If Not D.Exists Then D.Create()
              Trace.WriteLine("Creating new settings file at '" & PathToSettingsFile & "'")
              Dim W As IO.StreamWriter = F.CreateText
              W.Write("<Settings></Settings>")
              W.Flush()
              W.Close()
            End If
            F = Nothing
          Catch ex As Exception
            Throw New Exception("Could not create new settings file '" & PathToSettingsFile & "': " & ex.Message)
          End Try

          ' Attempt to load XML settings file, and if problem is detected, try recreating new file and loading again
          Try
            attempts += 1
            _XDoc.Load(PathToSettingsFile)
            SkipNewCheck = True

          Catch exL As Xml.XmlException
            ' On the first XmlException the file is deleted, and the next pass recreates it empty,
            ' losing every stored setting. A second failure throws.
            If attempts <= 1 Then
              Dim F As New System.IO.FileInfo(Me.PathToSettingsFile)
              If F.Exists Then F.Delete()
              F = Nothing
            Else
              Throw New Exception("The settings file contains invalid XML, which could not be reformatted.")
            End If
          Catch ex As Exception
            ' Other load errors, such as denied access, are not retried.
            Throw New Exception("Could not manage XML settings file: " & ex.Message)
          End Try

        Loop

      End If
      Return Me._XDoc
    End Get
  End Property

#End Region

#Region " Procedures "

  ''' <summary>
  ''' Returns the text of the first element with the member's name, or "" if there is none. Names
  ''' are compared case-sensitively.
  ''' </summary>
  Public Function GetSetting(ByVal S As [Enum]) As String
    Dim Setting As String
    Dim SettingValue As String = ""
    Dim Node As Xml.XmlNode
    Setting = S.ToString

    ' Find setting in settings file..
    For Each Node In XDoc.DocumentElement.ChildNodes
      If Node.Name = Setting Then
        SettingValue &= Node.InnerText
        Exit For
      End If
    Next

    Return SettingValue
  End Function
  ''' <summary>
  ''' Updates the first matching element or appends a new one, then writes the whole document to
  ''' disk. It returns False only when creating the element fails, and save errors throw.
  ''' </summary>
  Public Function SetSetting(ByVal S As [Enum], ByVal ElementValue As String) As Boolean
    Dim Setting As String
    Dim Done As Boolean = False
    Dim Node As Xml.XmlNode
    Setting = S.ToString

    Try
      ' The Finally block restores the default cursor even when saving throws.
      Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

      ' Find existing setting in settings file..
      For Each Node In XDoc.DocumentElement.ChildNodes
        If Node.Name = Setting Then
          Node.InnerText = ElementValue
          Done = True
          Exit For
        End If
      Next

      ' Append new setting to settings file as necessary..
      If Not Done Then
        Try
          Dim El As Xml.XmlElement = XDoc.CreateElement(Setting)
          El.InnerText = ElementValue
          XDoc.DocumentElement.AppendChild(El)
          Done = True
        Catch ex As Exception
          Trace.WriteLine("Could not create new XML node for '" & Setting & "': " & ex.Message)
          Done = False
        End Try
      End If

      ' Save settings file to disk..
      If Done Then
        Try
          XDoc.Save(PathToSettingsFile)
          Done = True
        Catch ex As Exception
          Throw New Exception("Could not save setting '" & Setting & "': " & ex.Message)
        End Try
      End If

    Finally
      Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Try
    Return Done
  End Function


#End Region

End Class
End Namespace

' Stores received SMS messages, either text or a GPS position, as one UTF-8 file per entry, named
' by a numeric ID, in an SMSLog folder under the application data folder. The shared constructor
' scans that folder once and keeps the sorted IDs in aIDs, which every instance shares.
' Constructing a new entry takes the next ID and adds it to aIDs at once, and Save writes the file
' and drops the entry MAX_MESSAGES IDs back. FromID reads a file back, Next, Previous, FirstSMS
' and LastSMS walk aIDs by position, and Message renders an entry as display text.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports CalneLio

Public Class SMSLog
  ''' <summary>
  ''' Size of the rolling log: each Save deletes the entry whose ID is this much lower.
  ''' </summary>
  Const MAX_MESSAGES As Integer = 5000

  Private Shared sPath As String
  ''' <summary>
  ''' IDs in list order: sorted at load, then new IDs appended, so after a wrap to 0 the list is no
  ''' longer ascending.
  ''' </summary>
  Private Shared aIDs As List(Of Integer)

  Private oPosition As Position
  Private nID As Integer
  Private sMessage, sKey, sSender As String
  Private dDataOra As Date
  Private blnHasPosition As Boolean

  Shared Sub New()
    Dim aFiles() As FileInfo
    Dim oDirectoryInfo As DirectoryInfo
    Dim oFileInfo As FileInfo
    Dim oMatch As Match
    Dim oRegexp As Regex
    Dim nAt As Integer

    sPath = System.IO.Path.Combine(Config.GetApplicationDataFolder(), "SMSLog")
    oDirectoryInfo = New DirectoryInfo(sPath)
    If Not oDirectoryInfo.Exists Then
      oDirectoryInfo.Create()
    End If
    aFiles = oDirectoryInfo.GetFiles
    aIDs = New List(Of Integer)

    ' Only file names holding digits followed by .txt yield an ID; other files in the folder are
    ' ignored.
    oRegexp = New Regex("(?<ID>([\d]+))\.txt", _
      RegexOptions.Compiled Or RegexOptions.IgnoreCase)
    For nAt = 0 To aFiles.Length - 1
      oFileInfo = aFiles(nAt)
      oMatch = oRegexp.Match(oFileInfo.Name)
      If oMatch.Success AndAlso Utility.IsFullValue(oMatch.Groups("ID").Value) Then
        aIDs.Add(Integer.Parse(oMatch.Groups("ID").Value, NumberStyles.Float, CultureInfo.InvariantCulture))
      End If
      oMatch = Nothing
    Next
    ' Sorting gives Next and Previous ascending order over the files found at startup.
    aIDs.Sort()
  End Sub

  ''' <summary>
  ''' The next ID is one more than the last entry in aIDs, e.g. IDs 3, 7, 12 give 13 and an empty
  ''' list gives 1. After Integer.MaxValue it wraps to 0, and since 0 is then last, the following ID
  ''' is 1.
  ''' </summary>
  Private Sub NewLoc(ByVal Sender As String, ByVal Message As String, ByVal Key As String, ByVal Position As Position)
    Dim nNewID As Integer

    If aIDs.Count > 0 Then
      nNewID = aIDs.Item(aIDs.Count - 1)
    Else
      nNewID = 0
    End If
    If nNewID < Integer.MaxValue Then
      nNewID += 1
    Else
      'Round Robin
      nNewID = 0
    End If
    NewLoc(nNewID, Sender, Date.Now, Message, Key, Position)
    ' The ID enters aIDs here, before any Save, so navigation already sees the entry even if its
    ' file is never written.
    aIDs.Add(nNewID)
  End Sub

  Private Sub NewLoc(ByVal ID As Integer, ByVal Sender As String, ByVal DataOra As Date, ByVal Message As String, ByVal Key As String, ByVal Position As Position)
    nID = ID
    Me.sSender = Sender
    sKey = Key
    dDataOra = DataOra
    sMessage = Message
    oPosition = Position
    ' blnHasPosition alone decides whether the entry is a GPS report or text, both for Message and
    ' for the kind flag written by Save.
    blnHasPosition = Not oPosition Is Nothing
  End Sub

  Sub New(ByVal Sender As String, ByVal Message As String, ByVal Key As String)
    NewLoc(Sender, Message, Key, Nothing)
  End Sub

  Sub New(ByVal Sender As String, ByVal Key As String, ByVal Position As Position)
    NewLoc(Sender, Nothing, Key, Position)
  End Sub

  ''' <summary>
  ''' Private constructors rebuild loaded entries with their stored ID and time; the public ones
  ''' take a fresh ID and the current time.
  ''' </summary>
  Private Sub New(ByVal ID As Integer, ByVal Sender As String, ByVal DataOra As Date, ByVal Message As String, ByVal Key As String)
    NewLoc(ID, Sender, DataOra, Message, Key, Nothing)
  End Sub

  Private Sub New(ByVal ID As Integer, ByVal Sender As String, ByVal DataOra As Date, ByVal Key As String, ByVal Position As Position)
    NewLoc(ID, Sender, DataOra, Nothing, Key, Position)
  End Sub

  ReadOnly Property ID() As Long
    Get
      Return nID
    End Get
  End Property

  ReadOnly Property Sender() As String
    Get
      Return Me.sSender
    End Get
  End Property

  ReadOnly Property Key() As String
    Get
      Return Me.sKey
    End Get
  End Property

  ReadOnly Property DataOra() As Date
    Get
      Return dDataOra
    End Get
  End Property

  ''' <summary>
  ''' Builds the display text: a non-empty key followed by two CRLFs, then either the position
  ''' details, one labelled line each with labels fetched through Language.LRS by id and default
  ''' text, or the raw message.
  ''' </summary>
  ReadOnly Property Message() As String
    Get
      Dim str As String = String.Empty
      If Utility.IsFullValue(Me.sKey) Then
        str &= Me.sKey & Chars.CRLF() & Chars.CRLF()
      End If
      If blnHasPosition Then
        ' The fix time is converted to local time before it is formatted.
        str &= Language.LRS(21, "Data e ora") & ": " & _
          Me.oPosition.DataOra.ToLocalTime.ToShortDateString & " " & Me.oPosition.DataOra.ToLocalTime.ToLongTimeString() & Chars.CRLF() & _
          Language.LRS(22, "Latitudine") & ": " & NMEA.LatitudeToString(Me.oPosition.Latitudine) & Chars.CRLF() & _
          Language.LRS(23, "Longitudine") & ": " & NMEA.LongitudeToString(Me.oPosition.Longitudine) & Chars.CRLF()
        If Me.oPosition.Velocita >= 0 Then
          '0 must be displayed
          str &= Language.LRS(19, "Velocità") & ": " & NMEA.KnotsToKmh(Me.oPosition.Velocita).ToString("0.0") & " km/h" & Chars.CRLF()
        End If
        If Not Double.IsNaN(Me.oPosition.Direzione) Then
          str &= Language.LRS(20, "Direzione") & ": " & Me.oPosition.Direzione.ToString("0") & "°" & Chars.CRLF()
        End If
        If Not Double.IsNaN(Me.oPosition.Altitudine) Then
          str &= Language.LRS(151, "Altitudine") & ": " & Me.oPosition.Altitudine.ToString("0.0") & "m" & Chars.CRLF()
        End If
        ' Batteria carries two units: a positive value is shown as a percentage, a negative one as
        ' volts after negation, e.g. -3.7 gives 3.70V, and 0 is left out.
        If Me.oPosition.Batteria > 0 Then
          str &= Language.LRS(24, "Batteria") & ": " & Me.oPosition.Batteria.ToString("0") & " %" & Chars.CRLF()
        ElseIf Me.oPosition.Batteria < 0 Then
          str &= Language.LRS(24, "Batteria") & ": " & (-Me.oPosition.Batteria).ToString("0.00") & "V" & Chars.CRLF()
        End If
        If Me.oPosition.Track <> 0 Then
          str &= Language.LRS(25, "Track") & ": " & Me.oPosition.Track.ToString() & Chars.CRLF()
        End If
        If Me.oPosition.GSMCell.Trim.Length > 0 Then
          str &= Language.LRS(178, "Cella GSM") & ": " & Me.oPosition.GSMCell & Chars.CRLF()
        End If
        ' Validity and state lines appear only for the listed enum values; any other value adds
        ' nothing.
        Select Case Me.oPosition.IsValid
          Case Position.enumPositionValid.Invalid
            str &= Language.LRS(179, "Segnale gps") & ": " & Language.LRS(175, "NON VALIDO") & Chars.CRLF()
          Case Position.enumPositionValid.Valid
            str &= Language.LRS(179, "Segnale gps") & ": " & Language.LRS(174, "VALIDO") & Chars.CRLF()
        End Select
        Select Case Me.oPosition.State
          Case Position.enumPositionState.Moving
            str &= Language.LRS(182, "Stato") & ": " & Language.LRS(183, "IN MOVIMENTO") & Chars.CRLF()

          Case Position.enumPositionState.NotMoving
            str &= Language.LRS(182, "Stato") & ": " & Language.LRS(184, "FERMO") & Chars.CRLF()

        End Select
      Else
        str &= sMessage
      End If
      Return str
    End Get
  End Property

  ReadOnly Property Position() As Position
    Get
      If blnHasPosition Then
        Return Me.oPosition
      Else
        Return Nothing
      End If
    End Get
  End Property

  ReadOnly Property HasPosition() As Boolean
    Get
      Return Me.blnHasPosition
    End Get
  End Property

  Private Shared Function GetFileName(ByVal ID As Integer) As String
    Return System.IO.Path.Combine(sPath, ID.ToString & ".txt")
  End Function

  ''' <summary>
  ''' Reads the Return-separated fields: sender, kind flag, timestamp, body or position, and an
  ''' optional key. A file that is missing, short or fails to parse is deleted and Nothing is
  ''' returned, which also removes its ID from aIDs.
  ''' </summary>
  Private Shared Function FromID(ByVal ID As Integer) As SMSLog
    Dim oStreamReader As StreamReader
    Dim aItems() As String
    Dim sFileName As String = GetFileName(ID)
    Dim    sMessage As String, oPosition As Position
    Dim sData, sKey As String

    If File.Exists(sFileName) Then
      oStreamReader = New StreamReader(sFileName, System.Text.Encoding.UTF8)
      sData = oStreamReader.ReadToEnd
      oStreamReader.Close()
      oStreamReader = Nothing
    Else
      sData = String.Empty
    End If
    ' The final WriteLine leaves a trailing separator, so a file without a key splits into five
    ' items with an empty fifth, and one with a key splits into six.
    aItems = sData.Split(Chars.Return())
    Try
      If aItems.Length >= 4 Then
        If aItems.Length >= 5 Then
          sKey = aItems(4)
        Else
          sKey = String.Empty
        End If
        If aItems(1) = "1" Then
          'GPS
          oPosition = Position.Parse(aItems(3))
          Return New SMSLog(ID, aItems(0), Date.ParseExact(aItems(2), "yyyyMMddHHmmss", CultureInfo.InvariantCulture), sKey, oPosition)
        Else
          'Text
          sMessage = aItems(3)
          ' Undoes Save's escaping: the \n and \r markers first, then backslash-backslash-space
          ' back to one backslash. For example, stored x\\ \n becomes x, a backslash and a Return.
          sMessage = sMessage.Replace("\n", Chars.Return)
          sMessage = sMessage.Replace("\r", Chars.LineFeed)
          sMessage = sMessage.Replace("\\ ", "\")
          Return New SMSLog(ID, aItems(0), Date.ParseExact(aItems(2), "yyyyMMddHHmmss", CultureInfo.InvariantCulture), sMessage, sKey)
        End If
      End If
    Catch ex As Exception
      'Invalid Log
    End Try
    Delete(ID)
    Return Nothing
  End Function

  Sub Save()
    Dim nOldLog As Integer
    Dim oStreamWriter As StreamWriter
    Dim sText As String

    ' The file is overwritten with the fields in the order FromID expects, each one ended by
    ' Chars.Return.
    oStreamWriter = New StreamWriter(GetFileName(Me.nID), False, System.Text.Encoding.UTF8)
    oStreamWriter.NewLine = Chars.Return()
    oStreamWriter.WriteLine(sSender)
    oStreamWriter.WriteLine(Utility.IIF(blnHasPosition, "1", "0"))
    oStreamWriter.WriteLine(dDataOra.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture))
    If blnHasPosition Then
      oStreamWriter.WriteLine(Me.oPosition.ToString)
    Else
      'Warning: Enable modification of this code to modify all occourrencies
      sText = Me.sMessage
      ' Backslashes are escaped first as backslash, backslash, space, so a literal backslash
      ' before n or r in the text cannot later be read as a line-break marker. Return and LineFeed
      ' then become \n and \r to keep the body on one line.
      sText = sText.Replace("\", "\\ ")
      sText = sText.Replace(Chars.Return(), "\n")
      sText = sText.Replace(Chars.LineFeed(), "\r")
      oStreamWriter.WriteLine(sText)
    End If
    ' The key line is written only when non-empty; FromID then reads an empty key from the
    ' trailing blank item.
    If Utility.IsFullValue(Me.sKey) Then
      oStreamWriter.WriteLine(Me.sKey)
    End If
    oStreamWriter.Flush()
    oStreamWriter.Close()

    oStreamWriter = Nothing
    ' Deletes the entry MAX_MESSAGES IDs back and wraps below zero: ID 5005 deletes 5, and ID 12
    ' deletes 12 - 5000 + 2147483646 = 2147478658. Delete does nothing if that ID is not listed.
    nOldLog = nID - MAX_MESSAGES
    If nOldLog < 0 Then
      nOldLog += Integer.MaxValue - 1
    End If
    Delete(nOldLog)
  End Sub

  Function [Next]() As SMSLog
    Dim nPos As Integer

    ' Position comes from the list index, not the ID value. If this entry's ID has been removed,
    ' IndexOf gives -1 and Next returns the first entry.
    nPos = aIDs.IndexOf(nID)
    If nPos < aIDs.Count - 1 Then
      Return FromID(aIDs.Item(nPos + 1))
    Else
      Return Nothing
    End If
  End Function

  Function Previous() As SMSLog
    Dim nPos As Integer

    nPos = aIDs.IndexOf(nID)
    ' At index 0, or when the ID is absent, there is no previous entry.
    If nPos > 0 Then
      Return FromID(aIDs.Item(nPos - 1))
    Else
      Return Nothing
    End If
  End Function

  Function HasNext() As Boolean
    Dim nPos As Integer

    nPos = aIDs.IndexOf(nID)
    Return nPos < aIDs.Count - 1
  End Function

  Function HasPrevious() As Boolean
    Dim nPos As Integer

    nPos = aIDs.IndexOf(nID)
    Return nPos > 0
  End Function

  ''' <summary>
  ''' The last entry in list order is the most recently added one, which after a wrap is not the
  ''' highest ID.
  ''' </summary>
  Shared Function LastSMS() As SMSLog
    If aIDs.Count > 0 Then
      Return FromID(aIDs.Item(aIDs.Count - 1))
    Else
      Return Nothing
    End If
  End Function

  Shared Function SMSCount() As Integer
    Return aIDs.Count
  End Function

  Shared Function FirstSMS() As SMSLog
    If aIDs.Count > 0 Then
      Return FromID(aIDs.Item(0))
    Else
      Return Nothing
    End If
  End Function

  Function Delete() As Boolean
    Return Delete(nID)
  End Function

  ''' <summary>
  ''' The ID leaves aIDs before the file is deleted, so a failing File.Delete returns False with the
  ''' list already updated.
  ''' </summary>
  Private Shared Function Delete(ByVal ID As Integer) As Boolean
    Dim nPos As Integer

    nPos = aIDs.IndexOf(ID)
    If nPos >= 0 AndAlso nPos < aIDs.Count Then
      aIDs.RemoveAt(nPos)
      Try
        File.Delete(GetFileName(ID))
        Return True
      Catch ex As Exception
      End Try
    End If
    Return False
  End Function

End Class

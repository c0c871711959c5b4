''' <summary>
''' Keeps a named collection of SMS items, unique by Description compared case-insensitively, capped
''' at MAX_COUNT and kept sorted. The collection is persisted as an INI file, sms.txt, under
''' Devices\name in the application data folder, or directly in that folder for a blank name. The
''' constructor loads from that file or, when it is absent, from the application registry key, and
''' then writes the file so later loads use it. Each change (Add, Delete by item, RemoveAt) rewrites
''' the whole file through Save, and Delete() removes the file, the folder of a named set, and the
''' in-memory items.
''' </summary>
Public Class SMSs
  Implements IEnumerable(Of SMS)

  Const ORDER_ALPHABETICALLY As Boolean = True
  Const MAX_COUNT As Integer = 500

  Private sName As String
  Private aList As New List(Of SMS)

  Sub New(ByVal name As String)
    Const SMS_SECTION As String = "Data"

    Dim nAt As Integer
    Dim oItem As SMS
    Dim oSettings As AdINISettings, oSection As AdINISettings.INISection
    Dim nCount As Integer

    sName = name
    If System.IO.File.Exists(DataFile) Then
      oSettings = New AdINISettings(DataFile)
      oSection = oSettings.Section(SMS_SECTION)
      nCount = Convert.ToInt32(oSection.Item("SMSsCount", "0"))
      For nAt = 0 To nCount - 1
        ' Items whose text SMS.FromString rejects are skipped, so the next Save renumbers the
        ' remaining keys from SMS0.
        oItem = SMS.FromString(oSection.Item("SMS" & nAt.ToString, String.Empty))
        If Not oItem Is Nothing Then
          aList.Add(oItem)
        End If
      Next
      oSection = Nothing
      oSettings = Nothing
      aList.Sort()
    Else
      ' With no file yet, items come from the registry values SMSsCount and SMS0 to SMSn-1, and
      ' Save then creates the file.
      nCount = Convert.ToInt32(Main.AppRegistryKey.GetValue("SMSsCount", 0))
      For nAt = 0 To nCount - 1
        oItem = SMS.FromString(Convert.ToString(Main.AppRegistryKey.GetValue("SMS" & nAt.ToString, String.Empty)))
        If Not oItem Is Nothing Then
          aList.Add(oItem)
        End If
      Next
      aList.Sort()
      Save()
    End If
  End Sub

  ReadOnly Property Name() As String
    Get
      Return sName
    End Get
  End Property

  Shared Function SMSsFolder() As String
    Dim sFolder As String

    sFolder = System.IO.Path.Combine(Config.GetApplicationDataFolder(), "Devices")
    If Not System.IO.Directory.Exists(sFolder) Then
      System.IO.Directory.CreateDirectory(sFolder)
    End If
    Return sFolder
  End Function

  Shared Function DataFolder(ByVal name As String) As String
    If name.Trim.Length > 0 Then
      Return System.IO.Path.Combine(SMSsFolder, name)
    Else
      Return Config.GetApplicationDataFolder()
    End If
  End Function

  Sub Delete()
    SyncLock Me
      System.IO.File.Delete(DataFile)
      ' Directory.Delete without recursion throws if the folder holds anything besides sms.txt.
      ' For a blank name the folder is the application data folder, which is kept.
      If sName.Trim.Length > 0 Then System.IO.Directory.Delete(System.IO.Path.GetDirectoryName(DataFile))
      Me.aList.Clear()
    End SyncLock
  End Sub

  ''' <summary>
  ''' Creates the named folder as a side effect whenever the path is asked for, so Save can write
  ''' without checking.
  ''' </summary>
  Private Function DataFile() As String
    Dim sFolder As String
    Dim sFileName As String

    sFolder = DataFolder(sName)
    If Me.sName.Trim.Length > 0 AndAlso Not System.IO.Directory.Exists(sFolder) Then
      System.IO.Directory.CreateDirectory(sFolder)
    End If

    sFileName = System.IO.Path.Combine(sFolder, "sms.txt")
    Return sFileName
  End Function

  ReadOnly Property Count() As Integer
    Get
      Return aList.Count
    End Get
  End Property

  Default ReadOnly Property Item(ByVal index As Integer) As SMS
    Get
      Return aList.Item(index)
    End Get
  End Property

  Default ReadOnly Property Item(ByVal Description As String) As SMS
    Get
      Dim oItem As SMS

      For Each oItem In aList
        If String.Compare(oItem.Description, Description, True) = 0 Then
          Return oItem
        End If
      Next
      Return Nothing
    End Get
  End Property

  Function Add(ByVal SMSItem As SMS) As Integer
    Dim nOldSMS As Integer = -1
    Dim nNewSMS As Integer

    ' An item with the same description, ignoring case, is replaced rather than duplicated.
    For nAt As Integer = 0 To aList.Count - 1
      If String.Compare(aList(nAt).Description, SMSItem.Description, True) = 0 Then
        nOldSMS = nAt
        Exit For
      End If
    Next
    If nOldSMS >= 0 Then
      aList.RemoveAt(nOldSMS)
    End If
    aList.Insert(0, SMSItem)
    ' Trimming runs before Sort, so it drops the last entries in the unsorted order; the new
    ' entry stands first and is kept.
    Do While aList.Count > MAX_COUNT
      aList.RemoveAt(aList.Count - 1)
    Loop
    ' The order comes from the default comparer of SMS.
    aList.Sort()
    ' Finds where the new item landed after sorting and returns that index. For example, adding a
    ' new description to a full list inserts it, drops the last entry, sorts, and returns the new
    ' item's sorted position.
    For nAt As Integer = 0 To aList.Count - 1
      If String.Compare(aList(nAt).Description, SMSItem.Description, True) = 0 Then
        nNewSMS = nAt
        Exit For
      End If
    Next
    Save()
    Return nNewSMS
  End Function

  ''' <summary>
  ''' Matches by description, ignoring case, and removes only the first match; RemoveAt then saves.
  ''' </summary>
  Sub Delete(ByVal SMSItem As SMS)
    For nAt As Integer = 0 To aList.Count - 1
      If String.Compare(aList(nAt).Description, SMSItem.Description, True) = 0 Then
        RemoveAt(nAt)
        Exit For
      End If
    Next
  End Sub

  Sub RemoveAt(ByVal index As Integer)
    aList.RemoveAt(index)
    Save()
  End Sub

  Sub Save()
    Const SMS_SECTION As String = "Data"

    Dim nAt As Integer
    Dim oSettings As AdINISettings, oSection As AdINISettings.INISection

    ' The whole list is written fresh: SMSsCount, then SMS0 to SMSn-1 in the current sorted order,
    ' the same keys the constructor reads.
    oSettings = New AdINISettings
    oSection = oSettings.Section(SMS_SECTION)
    oSection.Item("SMSsCount") = aList.Count.ToString
    For nAt = 0 To aList.Count - 1
      oSection.Item("SMS" & nAt.ToString) = aList.Item(nAt).ToString
    Next
    oSection = Nothing
    oSettings.Save(DataFile)
    oSettings = Nothing
  End Sub

  Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SMS) Implements System.Collections.Generic.IEnumerable(Of SMS).GetEnumerator
    Return aList.GetEnumerator
  End Function

  Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return aList.GetEnumerator
  End Function
End Class

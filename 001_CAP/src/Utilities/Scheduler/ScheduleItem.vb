Imports System.IO
Imports CAP.Configuration
Imports System.Xml

Namespace Utilities.Scheduler
''' <summary>
''' Holds one schedule of enabled days, a daily time window and a repeat interval, and stores it
''' under a task-named element in AutoScheduler.xml in the database data folder; CheckSchedule
''' decides whether the current minute is a run slot.
''' </summary>
Public Class ScheduleItem
    Public Property TaskName As String
    Public Property StartTime As TimeSpan
    Public Property EndTime As TimeSpan
    Public Property Interval As TimeSpan
    Public Property DaysofWeek As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Defaults: every day enabled, a window from 09:00 to 17:00, and an hourly interval.
    ''' </summary>
    Public Sub New()
        DaysofWeek = New Dictionary(Of String, Boolean)
        DaysofWeek.Add("Monday", True)
        DaysofWeek.Add("Tuesday", True)
        DaysofWeek.Add("Wednesday", True)
        DaysofWeek.Add("Thursday", True)
        DaysofWeek.Add("Friday", True)
        DaysofWeek.Add("Saturday", True)
        DaysofWeek.Add("Sunday", True)
        StartTime = New TimeSpan(9, 0, 0)
        EndTime = New TimeSpan(17, 0, 0)
        Interval = New TimeSpan(1, 0, 0)
        TaskName = "CAPReportsUploader"
    End Sub

    ''' <summary>
    ''' Uses the same window and interval as the parameterless constructor, but every day takes the
    ''' given flag; Load passes False, so days missing from the file stay off.
    ''' </summary>
    Public Sub New(ByVal isBackupDefault As Boolean)
        'Default option is if the schedule backup is ON or OFF
        ' 1: ON   IF ON, set the weekdays to ON
        ' 0: OFF
        DaysofWeek = New Dictionary(Of String, Boolean)
        DaysofWeek.Add("Monday", isBackupDefault)
        DaysofWeek.Add("Tuesday", isBackupDefault)
        DaysofWeek.Add("Wednesday", isBackupDefault)
        DaysofWeek.Add("Thursday", isBackupDefault)
        DaysofWeek.Add("Friday", isBackupDefault)
        DaysofWeek.Add("Saturday", isBackupDefault)
        DaysofWeek.Add("Sunday", isBackupDefault)
        StartTime = New TimeSpan(9, 0, 0)
        EndTime = New TimeSpan(17, 0, 0)
        Interval = New TimeSpan(1, 0, 0)
        TaskName = "CAPReportsUploader"
    End Sub
    ''' <summary>
    ''' The parameter, not the TaskName property, names the element written, and it is used as an
    ''' XML element name and XPath step, so it must be a valid element name. Each SaveNode call
    ''' reloads and rewrites the file, and the calls run parent first because SaveNode can only add
    ''' a child under an existing parent.
    ''' </summary>
    Public Sub Save(ByRef TaskName As String)
        Dim Doc As New XmlDocument
        Dim dataPath As String = DatabaseSettings.GetDatabaseSetting.DataPath
        Dim filePath As String = "AutoScheduler.xml"
        filePath = dataPath & "\" & filePath

        ' A new file gets only the AutoSchedule root, so the nodes below have somewhere to attach.
        If Not File.Exists(filePath) Then
            Dim fs As FileStream = File.Create(filePath)
            fs.Close()
            'Create the root node
            Dim RootNode As XmlNode = Doc.CreateElement("AutoSchedule")
            RootNode.InnerXml = ""
            Doc.AppendChild(RootNode)
            Doc.Save(filePath)
        End If


        ' Writing empty inner XML to an existing task node wipes its children, so every value
        ' below is recreated from this object rather than merged.
        SaveNode("AutoSchedule", TaskName, "")
        SaveNode("AutoSchedule/" & TaskName, "StartTime", StartTime.ToString)
        SaveNode("AutoSchedule/" & TaskName, "EndTime", EndTime.ToString)
        SaveNode("AutoSchedule/" & TaskName, "Interval", Interval.ToString)
        ' Clearing DaysOfWeek the same way drops day entries that are no longer in the dictionary
        ' before each day is written as "True" or "False".
        SaveNode("AutoSchedule/" & TaskName, "DaysOfWeek", "")
        For Each day In Me.DaysofWeek
            SaveNode("AutoSchedule/" & TaskName & "/" & "DaysOfWeek", day.Key, day.Value.ToString)
        Next

    End Sub
    ''' <summary>
    ''' Loads the file, finds parent/child by XPath, and either creates the child under the parent
    ''' or replaces its inner XML; if the parent is missing, Node is Nothing and AppendChild throws.
    ''' </summary>
    Private Sub SaveNode(ByVal psParentNode As String, ByVal psChildNode As String, _
                       ByVal psInnerXML As String)
        Dim Doc As New XmlDocument
        Dim dataPath As String = DatabaseSettings.GetDatabaseSetting.DataPath
        Dim file As String = "AutoScheduler.xml"
        file = dataPath & "\" & file

        Doc.Load(file)
        Dim Node As XmlNode
        Dim ChildNode As XmlNode
        Dim lsPath As String = psParentNode & "/" & psChildNode

        ChildNode = Doc.SelectSingleNode(lsPath)

        If ChildNode Is Nothing Then
            'Existing node is not found
            Node = Doc.SelectSingleNode(psParentNode)

            'Create a new node
            ChildNode = Doc.CreateElement(psChildNode)
            ChildNode.InnerXml = psInnerXML
            Node.AppendChild(ChildNode)
        Else
            'Node exists, just update...
            ChildNode.InnerXml = psInnerXML
        End If
        Doc.Save(file)
    End Sub
    ''' <summary>
    ''' Returns the New(False) defaults when the file or task is missing; TaskName is not read back
    ''' and keeps its default. Empty values keep the defaults, while text that TimeSpan.Parse or
    ''' Boolean.Parse cannot read throws.
    ''' </summary>
    Shared Function Load(ByVal psTaskName As String) As ScheduleItem
        Load = New ScheduleItem(False)
        Dim Doc As New XmlDocument
        Dim dataPath As String = DatabaseSettings.GetDatabaseSetting.DataPath
        Dim filePath As String = "AutoScheduler.xml"
        filePath = dataPath & "\" & filePath
        Dim ScheduleNode As XmlNode
        If File.Exists(filePath) Then
            Doc.Load(filePath)
            'Check the Task in the xml file and List the days of the week

            ScheduleNode = Doc.SelectSingleNode("AutoSchedule/" & psTaskName)
            If Not ScheduleNode Is Nothing Then

                With Load
                    'Check the xml for the start time
                    Dim nodeValue As String = LoadNode("AutoSchedule/" & psTaskName & "/StartTime")
                    If Trim(nodeValue).Length > 0 Then
                        .StartTime = TimeSpan.Parse(nodeValue)
                    End If

                    'Check the xml for the End time
                    nodeValue = LoadNode("AutoSchedule/" & psTaskName & "/EndTime")
                    If Trim(nodeValue).Length > 0 Then
                        .EndTime = TimeSpan.Parse(nodeValue)
                    End If


                    'Check the xml for the time Interval
                    nodeValue = LoadNode("AutoSchedule/" & psTaskName & "/Interval")
                    If Trim(nodeValue).Length > 0 Then
                        .Interval = TimeSpan.Parse(nodeValue)
                    End If

                    'Check the xml for the days of the week
                    Dim lNewList As New Dictionary(Of String, Boolean)
                    ' A new dictionary is built because entries can't be changed while the
                    ' existing one is being enumerated; a day with no value in the file becomes
                    ' False.
                    For Each item In .DaysofWeek
                        'check if the dictionary exists in the XML file
                        Dim strItem As String = LoadNode("AutoSchedule/" & psTaskName & "/DaysOfWeek/" & item.Key)
                        If Trim(strItem).Length > 0 Then
                            lNewList.Add(item.Key, Boolean.Parse(strItem))
                        Else
                            lNewList.Add(item.Key, False)
                        End If

                    Next

                    'Update all items with the loaded values
                    .DaysofWeek.Clear()
                    .DaysofWeek = lNewList
                End With

            End If
        End If

    End Function
    ''' <summary>
    ''' Reads the file afresh and returns the node's inner XML, or "" when the path does not exist.
    ''' </summary>
    Private Shared Function LoadNode(ByVal psNodePath As String) As String
        Dim Doc As New XmlDocument
        Dim dataPath As String = DatabaseSettings.GetDatabaseSetting.DataPath
        Dim file As String = "AutoScheduler.xml"
        file = dataPath & "\" & file
        Doc.Load(file)

        Dim Node As XmlNode = Doc.SelectSingleNode(psNodePath)

        If Node Is Nothing Then
            LoadNode = ""
        Else
            LoadNode = Node.InnerXml
        End If

    End Function
    ''' <summary>
    ''' Looks up today by the DayOfWeek enum name, which matches the English keys; a dictionary
    ''' lacking that key throws. True is returned only during a matching whole minute, so the caller
    ''' must poll at least once a minute.
    ''' </summary>
    Public Function CheckSchedule() As Boolean
        If Me.DaysofWeek.Item(Now.DayOfWeek.ToString) Then
            Dim range, intervalMinutes As Integer

            ' Minutes are rounded by CInt, so the start minute and end minute themselves count as
            ' slots.
            If CInt(Now.TimeOfDay.TotalMinutes) = CInt(Me.EndTime.TotalMinutes) Or CInt(Now.TimeOfDay.TotalMinutes) = CInt(Me.StartTime.TotalMinutes) Then
                Return True
            ElseIf Now.TimeOfDay < Me.EndTime And Now.TimeOfDay > Me.StartTime Then
                ' Example: start 09:00 (540 min), interval 1 h (60), now 11:00 gives 660 - 540 =
                ' 120, and 120 Mod 60 = 0, so True; at 11:30 the remainder is 30 and the result is
                ' False. An interval that rounds to zero minutes makes Mod throw.
                range = CInt(Now.TimeOfDay.TotalMinutes) - CInt(Me.StartTime.TotalMinutes)
                intervalMinutes = CInt(Me.Interval.TotalMinutes)
                If range Mod intervalMinutes = 0 Then Return True
            End If
        End If
        Return False
    End Function
End Class
End Namespace

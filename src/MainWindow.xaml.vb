' Lets the user load an exported profile collection, then finds names that appear with more than
' one birth year across the cast and crew credits and shows them in a tree of name, birth-year and
' title nodes. Loading is driven by ProData's ProgressChanged and RunWorkerCompleted events.
' Completion calls Run, which chains Step_1 to Step_4: two background passes fill m_Names from
' m_Dict, a short pause follows, and the tree is then built on the UI thread. Node Tags carry the
' "Name=", "BY=" and "ID=" prefixes that later handlers parse to find the selected profile or
' person. Names marked handled with Delete are kept through clsExceptions, drawn green and
' collapsed, and left out of the rebuild when HideHandled is set.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports BirthYear
Imports ProfilerData

Class MainWindow

    ''' <summary>
    ''' Tag prefix for name nodes; ChangeExclusion and the Delete key handler test for it.
    ''' </summary>
    Private Const cNameTag As String = "Name="
    ''' <summary>
    ''' Tag prefix for birth-year nodes; FindPerson strips it to recover the year text.
    ''' </summary>
    Private Const cByTag As String = "BY="
    ''' <summary>
    ''' Tag prefix for title nodes, whose full Tag reads "ID=|&lt;profile id&gt;|&lt;production
    ''' year&gt;".
    ''' </summary>
    Private Const cIdTag As String = "ID="
    ''' <summary>
    ''' Shown in place of birth year 0, which Step_2 uses for credits without a known year.
    ''' </summary>
    Private Const cUnknown As String = "????"

    ''' <summary>
    ''' Status background saved by Run and put back by Step_4 once the pink "busy" colour is no
    ''' longer needed.
    ''' </summary>
    Private m_bg As Brush
    ''' <summary>
    ''' Profiles by ID as delivered by the loader; title-node PIDs index into it.
    ''' </summary>
    Private m_Dict As Dictionary(Of String, clsProfile)
    Private m_List() As ProData.TitleID
    ''' <summary>
    ''' Name to its birth years and credits; the sorted keys give the tree its alphabetical order of
    ''' names.
    ''' </summary>
    Private m_Names As SortedList(Of String, clsNameEntry)
    Private m_objData As ProData
    Private WithEvents m_RescanTimer As Timers.Timer
    ''' <summary>
    ''' Single top node of the tree; the expand and collapse menus walk its children.
    ''' </summary>
    Private WithEvents m_Root As TreeViewItem

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) _
     Handles mnuOpen.Click

        Try

            Dim objOpenFileDialog As New Microsoft.Win32.OpenFileDialog()

            ' Set filter for file extension and default file extension 
            objOpenFileDialog.Filter = "Profiler exports (*.xml)|*.xml"
            objOpenFileDialog.FilterIndex = 0
            objOpenFileDialog.Title = "Select exported collection"

            ' Display OpenFileDialog by calling ShowDialog method 
            Dim showOpenDialog As Boolean? = objOpenFileDialog.ShowDialog()

            ' Get the selected file name and load it
            If True = showOpenDialog Then
                ' Resets the tree and the lookup tabs, and locks the menu until RunWorkerCompleted
                ' re-enables it, so a second load cannot start mid-run.
                tvwBirthYears.Items.Clear()
                tabImdb.Header = "IMDb"
                tabForum.Header = "Forum"
                mnuMain.IsEnabled = False

                ' A new loader per file, so handlers from an earlier load stay on the old
                ' instance.
                m_objData = New ProData()
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted

                txtShowProcessing.Text = "Loading the xml file"
                pbarLoad.Value = 0
                pbarLoad.Maximum = 100

                ' Load returns before the data is ready; results arrive through the two handlers
                ' attached above.
                m_objData.Load(objOpenFileDialog.FileName, "")

            End If

            objOpenFileDialog = Nothing

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub objData_ProgressChanged(sender As Object,
     e As ProgressChangedEventArgs)
        Try

            ' The loader reports 0 to 100, which matches the bar maximum set before Load.
            txtShowProcessing.Text = $"Processing {e.ProgressPercentage}%"
            pbarLoad.Value = e.ProgressPercentage

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub objData_RunWorkerCompleted(sender As Object,
     e As RunWorkerCompletedEventArgs)
        Try

            ' The dictionary is taken even when the load was cancelled, and Run still processes
            ' whatever it holds.
            m_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList
            If e.Cancelled Then
                txtShowProcessing.Text = "Aborted!"
            Else
                txtShowProcessing.Text = $"{m_Dict.Count} profiles loaded."
                pbarLoad.Value = 100
            End If
            mnuMain.IsEnabled = True
            ' Starts the Step_1 to Step_4 chain that turns the loaded profiles into the tree.
            Run()

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Groups a credit under its exact name string; the PID argument has the form "&lt;profile
    ''' id&gt;|&lt;credit type&gt;". It is called only from inside the single background loop of
    ''' Step_1 or Step_2, so the calls run one after another.
    ''' </summary>
    Private Sub AddPerson(
             Name As String, BirthYear As Integer, PID As String)

        Try
            If m_Names.ContainsKey(Name) Then
                m_Names(Name).AddPID(BirthYear, PID)
            Else
                Dim nameEntry = New clsNameEntry(Name)
                nameEntry.AddPID(BirthYear, PID)
                m_Names.Add(Name, nameEntry)
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the tree from m_Names on the UI thread. It runs last in the chain and again each time
    ''' a filter checkbox changes.
    ''' </summary>
    Private Sub Step_4()
        Try

            Dim newExclusion As Boolean
            Dim thisBy As Integer
            Dim thisPid As String
            Dim thisEntry As clsNameEntry
            Dim thisNameKey As String
            Dim thisTVI As TreeViewItem
            Dim thisTviBy As TreeViewItem
            Dim thisTviTitle As TreeViewItem
            Dim nameHeader As String
            Dim rowHeader As String

            m_Root = New TreeViewItem()
            m_Root.Header = "Names with multiple birthyears"
            m_Root.Tag = String.Empty
            m_Root.IsExpanded = True

            For lngIdx As Integer = 0 To (m_Names.Count - 1)
                thisEntry = m_Names.Values(lngIdx)
                thisNameKey = m_Names.Keys(lngIdx)
                ' Only names with at least two birth years are kept. With ZeroOnly set, the first
                ' value from GetBYs must also be 0, the unknown year that Step_2 adds.
                If thisEntry.GetBYs.Count > 1 AndAlso
                 (Not clsSettings.ZeroOnly OrElse
                  thisEntry.GetBYs()(0) = 0) Then
                    nameHeader = thisNameKey

                    thisTVI = New TreeViewItem()
                    thisTVI.Header = nameHeader
                    thisTVI.Tag = $"{cNameTag}{nameHeader}"
                    thisTVI.IsExpanded = True

                    ' An excluded name is dropped completely when HideHandled is on; otherwise it
                    ' is built in full and then marked handled below.
                    newExclusion = clsExceptions.isExcluded(thisNameKey)
                    If Not (newExclusion And clsSettings.HideHandled) Then

                        For Each thisBy In thisEntry.GetBYs()

                            thisTviBy = New TreeViewItem()
                            ' Starts as the number itself; year 0 is then shown as the unknown
                            ' marker, while the Tag keeps "BY=0".
                            thisTviBy.Header = thisBy
                            If thisBy = 0 Then
                                thisTviBy.Header = cUnknown
                            End If
                            thisTviBy.Tag = $"{cByTag}{thisBy}"
                            thisTviBy.IsExpanded = True
                            thisTVI.Items.Add(thisTviBy)

                            For Each thisPid In thisEntry.GetPIDs(thisBy)
                                ' Each PID is "<profile id>|<credit type>"; for example
                                ' "abc|Actor" gives PID "abc" and credit type "Actor".
                                Dim PID As String = thisPid.Split("|")(0)
                                Dim CreditType As String = thisPid.Split("|")(1)

                                Dim profile As clsProfile = m_Dict(PID)
                                ' Only the part of the title before its first colon is shown; for
                                ' example "Movie: The Sequel" is listed as "Movie".
                                Dim rowTitle As String = profile.Title.Split(":")(0)
                                Dim rowYear As String = CStr(profile.ProductionYear)
                                thisTviTitle = New TreeViewItem()
                                rowHeader = $"{CreditType}: {rowTitle} ({rowYear})"
                                thisTviTitle.Header = rowHeader
                                ' The empty slot after "ID=" means Split("|") gives the PID at
                                ' index 1 and the year at index 2, whether or not the prefix is
                                ' stripped first.
                                thisTviTitle.Tag = $"{cIdTag}|{PID}|{rowYear}"

                                thisTviBy.Items.Add(thisTviTitle)
                            Next
                        Next

                        If newExclusion = True Then
                            ' Must run after the children are added, because ChangeExclusion
                            ' stores a copy of them in the Tag before clearing the node.
                            ChangeExclusion(thisTVI)
                        End If

                        m_Root.Items.Add(thisTVI)
                    End If
                End If
            Next

            tvwBirthYears.Items.Add(m_Root)
            ' Undoes the pink background set by Step_2, Step_3 or a checkbox rebuild.
            txtShowProcessing.Background = m_bg
            txtShowProcessing.Text = $"{m_Root.Items.Count} names"
            m_Root.IsExpanded = True

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for g_BirthYear.BirthYearListLoaded; the stored flag decides in cmnuLookup_Click
    ''' whether a forum lookup is tried.
    ''' </summary>
    Private Sub BirthYearListLoaded(success As Boolean)
        Try
            g_BirthYearLoaded = success

            If success Then
                txtByLoaded.Text = "Birth year list loaded."
            Else
                txtByLoaded.Text = "FAILED to load birth year list!"
            End If
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles a name node between normal and handled. A normal node keeps its "Name=" string Tag;
    ''' a handled node holds in its Tag a deep copy of itself with all its children, so the children
    ''' can be restored later. Other nodes are ignored.
    ''' </summary>
    Private Sub ChangeExclusion(tvi As TreeViewItem)

        Dim tviNew As TreeViewItem

        Try
            ' The OrElse keeps CStr from running on a Tag that is already a TreeViewItem.
            If tvi IsNot Nothing AndAlso
             (TypeOf tvi.Tag Is TreeViewItem OrElse
             CStr(tvi.Tag).StartsWith(cNameTag)) Then
                ' The foreground is compared as brush text, so only a node drawn black counts as
                ' unhandled.
                If tvi.Foreground.ToString = Brushes.Black.ToString() Then
                    tvi.Foreground = Brushes.Green
                    tvi.FontWeight = FontWeights.Bold
                    For Each tviSub As TreeViewItem In tvi.Items
                        tviSub.FontWeight = FontWeights.Normal
                    Next
                    tvi.IsExpanded = False
                    ' A deep copy is stashed before Items.Clear, so the birth-year and title nodes
                    ' survive while the handled node shows no children.
                    tvi.Tag = TviCopy(tvi)
                    tvi.Items.Clear()
                    clsExceptions.AddException(tvi.Header)
                Else
                    ' The stash itself is copied and its children are copied again before they are
                    ' added, because a WPF element can belong to only one parent and the stashed
                    ' children are still attached to the stash.
                    tviNew = TviCopy(CType(tvi.Tag, TreeViewItem))
                    For Each objItem In tviNew.Items
                        tvi.Items.Add(TviCopy(CType(objItem, TreeViewItem)))
                    Next
                    ' Restores the original "Name=" string, because the copy kept the Tag the node
                    ' had before it was marked.
                    tvi.Tag = tviNew.Tag
                    tvi.Foreground = Brushes.Black
                    tvi.FontWeight = FontWeights.Normal
                    tvi.IsExpanded = True
                    clsExceptions.RemoveException(tvi.Header)
                End If
            End If
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub chkHideHandled_Click(sender As Object, e As RoutedEventArgs) _
     Handles chkHideHandled.Click
        Try
            ' The new value is read by Step_4 when the tree is rebuilt below.
            clsSettings.HideHandled = chkHideHandled.IsChecked.Value

            If m_Names IsNot Nothing Then
                tvwBirthYears.Items.Clear()
                txtShowProcessing.Text = "Re-building treeview"
                txtShowProcessing.Background = Brushes.Pink
                ' Rebuilds from the existing m_Names through Step_3, skipping both data passes;
                ' before any load m_Names is Nothing and only the setting changes.
                Step_3()
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkZeroOnly_Click(sender As Object, e As RoutedEventArgs) Handles chkZeroOnly.Click
        Try
            clsSettings.ZeroOnly = chkZeroOnly.IsChecked.Value

            If Not IsNothing(m_Names) Then
                tvwBirthYears.Items.Clear()
                txtShowProcessing.Text = "Re-building treeview"
                txtShowProcessing.Background = Brushes.Pink
                ' Same rebuild path as the HideHandled box; Step_4 applies the ZeroOnly filter.
                Step_3()
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuEpisodes_Click(sender As Object, e As RoutedEventArgs) _
     Handles cmnuEpisodes.Click

        Dim thisPerson As String
        Dim thisTitleId As String

        Try

            ' Works only on a title node: "ID=|abc|1999" becomes "|abc|1999", and index 1 of the
            ' split is the profile ID "abc".
            thisTitleId = CStr(CType(tvwBirthYears.SelectedItem, TreeViewItem).Tag).
             Substring(cIdTag.Length).Split("|")(1)
            ' Keeps only the name part of FindPerson's "name|year" result.
            thisPerson = FindPerson(CType(tvwBirthYears.SelectedItem, TreeViewItem)).Split("|")(0)

            Dim profile = m_Dict(thisTitleId)
            ' The episode window marks this person's rows when they match the title's producer or
            ' assistant credit.
            Dim win = New winEpisodes(profile, thisPerson)
            win.Owner = Me
            win.ShowDialog()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub cmnuLookup_Click(sender As Object, e As RoutedEventArgs) _
     Handles cmnuLookup.Click
        Try
            Dim thisName As String
            Dim result As String
            Dim thisText As String
            Dim thisBy As String
            Dim thisCreditType As String
            Dim thisYear As String

            result = FindPerson(CType(tvwBirthYears.SelectedItem, _
             TreeViewItem))
            thisName = result.Split("|")(0)
            ' Splits only at the first colon, so for a header "Actor: Title (1999)" the text is "
            ' Title (1999)", with the leading space kept.
            thisText = CStr(CType(tvwBirthYears.SelectedItem, _
             TreeViewItem).Header).Split({":"c}, 2)(1)
            thisYear = CType(tvwBirthYears.SelectedItem, _
             TreeViewItem).Tag.split("|")(2)
            ImdbBrowser.Lookup(thisText, thisName)
            tabImdb.Header = thisText

            ' Birth-year text from the BY node that holds the selected title; "0" is shown as the
            ' unknown marker.
            thisBy = result.Split("|")(1)
            thisCreditType = CType(tvwBirthYears.SelectedItem, _
             TreeViewItem).Header.split(":")(0)
            If thisBy = "0" Then
                thisBy = cUnknown
            End If
            ' The forum lookup is tried only after the birth-year list has finished loading; the
            ' forum tab's header reports which case applied.
            If g_BirthYearLoaded Then
                If ForumBrowser.Lookup(thisName) Then
                    tabForum.Header = $"{thisName} ({thisBy}) {thisCreditType}"
                Else
                    tabForum.Header = $"{thisName} is not in BY-list"
                End If
            Else
                tabForum.Header = "Birth years not available"
            End If

            ' Switches to the second tab once both lookups have been started.
            tabMain.SelectedIndex = 1
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Finds the name and birth year above a title node by scanning the whole tree for the same
    ''' object. For a title under "Jane Doe" &gt; "BY=1970" it returns "Jane Doe|1970". It returns
    ''' an empty string when no title node matches, which includes name and BY nodes passed in
    ''' themselves.
    ''' </summary>
    Private Function FindPerson(tviSearched As TreeViewItem) As String
        Dim Name As String = String.Empty
        Dim Result As Boolean = False
        Dim thisBy As String = String.Empty
        Dim thisName As String = String.Empty
        Dim idx As Integer
        Dim TviX As TreeViewItem

        Try
            idx = 0
            While Not Result
                TviX = CType(tvwBirthYears.Items(0).items(idx), _
                 TreeViewItem)
                thisName = CStr(TviX.Header)
                For Each tviSub As TreeViewItem In TviX.Items
                    If Not Result Then
                        ' Updated only until a match is found, so after the loop it holds the year
                        ' of the BY node that contains the match.
                        thisBy = CStr(tviSub.Tag).Substring(cByTag.Length)
                        For Each Item As TreeViewItem In tviSub.Items
                            If Item Is tviSearched Then
                                Result = True
                            End If
                        Next
                    End If
                Next
                idx = idx + 1
                ' Ends the scan after the last name node and clears thisName, which makes the
                ' function return an empty string.
                If Not Result AndAlso idx >= tvwBirthYears.Items(0).items.count Then
                    Result = True
                    thisName = String.Empty
                End If
            End While

            If thisName <> String.Empty Then
                Name = $"{thisName}|{thisBy}"
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

        Return Name
    End Function

    ''' <summary>
    ''' A title counts as having episodes when any cast or crew entry is an Episodes divider; the
    ''' crew is checked only when the cast has none.
    ''' </summary>
    Private Function HasEpisodes(profile As clsProfile) As Boolean
        Dim result As Boolean = False

        Try
            For Each actor In profile.Cast
                If actor.DividerType = clsActor.eDividerType.Episodes Then
                    result = True
                    Exit For
                End If
            Next

            If Not result Then
                For Each credit In profile.Crew
                    If credit.DividerType = clsCredit.eDividerType.Episodes Then
                        result = True
                        Exit For
                    End If
                Next
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

        Return result

    End Function

    Private Sub MainWindow_Closing(
            sender As Object,
            e As CancelEventArgs) _
        Handles Me.Closing

        ' Persists the filter settings and the handled-name list that MainWindow_Loaded reads
        ' back.
        clsSettings.Save()
        clsExceptions.SaveExceptions()

    End Sub
    Private Sub MainWindow_Loaded(sender As Object,
     e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' Loaded before the checkboxes are synced, so they show the saved filter values.
            clsSettings.Load()
            clsExceptions.LoadExceptions()

            chkZeroOnly.IsChecked = clsSettings.ZeroOnly
            chkHideHandled.IsChecked = clsSettings.HideHandled

            ShowJolieStatus()
            ' A Ping result other than version 0.0 is taken to mean HTTPJolie answered; the result
            ' decides how double-clicks select a profile.
            If clsJolie.Ping() <> New Version(0, 0) Then
                clsSettings.UseHttpJolie = True
            Else
                clsSettings.UseHttpJolie = False
            End If
            ShowJolieStatus()

            m_RescanTimer = New Timers.Timer
            m_RescanTimer.Interval = 100

            ' The handler is attached before Initialize, so a completion raised from inside
            ' Initialize is still received.
            AddHandler g_BirthYear.BirthYearListLoaded, _
             AddressOf BirthYearListLoaded
            g_BirthYear.Initialize()

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuAbout_Click(sender As Object,
     e As RoutedEventArgs) Handles mnuAbout.Click

        Dim objWinAbout As winAbout
        objWinAbout = New winAbout()
        objWinAbout.ShowDialog()

    End Sub

    ''' <summary>
    ''' Leaves every name node open and closes each birth-year node, so only names and years stay
    ''' visible.
    ''' </summary>
    Private Sub mnuCollapsBY_Click(
            sender As Object,
            e As RoutedEventArgs) _
        Handles mnuCollapsBY.Click
        Try
            For lngName = 0 To m_Root.Items.Count - 1
                Dim tviName = CType(m_Root.Items(lngName), TreeViewItem)
                tviName.IsExpanded = True
                For lngBY = 0 To tviName.Items.Count - 1
                    Dim tviBY = CType(tviName.Items(lngBY), TreeViewItem)
                    tviBY.IsExpanded = False
                Next
            Next
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCollapsName_Click(
            sender As Object,
            e As RoutedEventArgs) _
        Handles mnuCollapsName.Click
        Try
            For lngName = 0 To m_Root.Items.Count - 1
                Dim tviName = CType(m_Root.Items(lngName), TreeViewItem)
                tviName.IsExpanded = False
            Next
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object,
     e As RoutedEventArgs) Handles mnuExit.Click

        Me.Close()

    End Sub

    Private Sub mnuExpand_Click(
            sender As Object,
            e As RoutedEventArgs) _
        Handles mnuExpand.Click

        Try
            For lngName = 0 To m_Root.Items.Count - 1
                Dim tviName = CType(m_Root.Items(lngName), TreeViewItem)
                tviName.IsExpanded = True
                For lngBY = 0 To tviName.Items.Count - 1
                    Dim tviBY = CType(tviName.Items(lngBY), TreeViewItem)
                    tviBY.IsExpanded = True
                Next
            Next
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) _
     Handles mnuHelp.Click

        Try
            Dim P = Path.Combine(
             My.Application.Info.DirectoryPath, "BirthYearView.chm")
            If File.Exists(P) Then
                ' Shell execution lets the system open the .chm with its registered viewer;
                ' nothing happens when the file is absent.
                Process.Start(New ProcessStartInfo(P) With {.UseShellExecute = True})
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) _
     Handles mnuSettings.Click

        Try
            Dim winSettings As New winJolieSettings()

            winSettings.ShowDialog()
            ' The settings window can change UseHttpJolie, so the status line is refreshed after
            ' it closes.
            ShowJolieStatus()
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Entry point of the processing chain after a load.
    ''' </summary>
    Private Sub Run()
        Try
            ' Captures the normal background before later steps paint it pink.
            m_bg = txtShowProcessing.Background
            clsSettings.ZeroOnly = chkZeroOnly.IsChecked.Value

            ' A fresh list per load, so names from an earlier file are not carried over.
            m_Names = New SortedList(Of String, clsNameEntry)
            Step_1()

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowJolieStatus()
        Try
            If clsSettings.UseHttpJolie Then
                txtJolie.Text = "HTTPJolie available."
                txtJolie.Foreground = Brushes.DarkGreen
            Else
                txtJolie.Text = "HTTPJolie not available."
                txtJolie.Foreground = Brushes.Red
            End If
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        Try
            ' The expand and collapse menus act on the tree, which is on tab 0, so they are
            ' enabled only there.
            If tabMain.SelectedIndex = 0 Then
                mnuCollapsName.IsEnabled = True
                mnuCollapsBY.IsEnabled = True
                mnuExpand.IsEnabled = True
            Else
                mnuCollapsName.IsEnabled = False
                mnuCollapsBY.IsEnabled = False
                mnuExpand.IsEnabled = False
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deep-copies a node: header, Tag and expansion state, recursing through all descendants. The
    ''' Tag is assigned as it stands, so a stashed TreeViewItem Tag is shared with the copy, not
    ''' duplicated.
    ''' </summary>
    Private Function TviCopy(item As TreeViewItem) As TreeViewItem
        Dim tvNew As TreeViewItem

        Try
            tvNew = New TreeViewItem()
            tvNew.Header = item.Header
            tvNew.Tag = item.Tag
            tvNew.IsExpanded = item.IsExpanded

            For Each tviSub As TreeViewItem In item.Items
                Dim tviNew As TreeViewItem = TviCopy(tviSub)
                tviNew.IsExpanded = tviSub.IsExpanded
                tvNew.Items.Add(tviNew)
            Next

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

        Return tvNew

    End Function

    Private Sub tvwBirthYears_ContextMenuOpening(
            sender As Object,
            e As ContextMenuEventArgs) _
        Handles tvwBirthYears.ContextMenuOpening

        Try
            If Not IsNothing(tvwBirthYears.SelectedItem) Then
                Dim Tvi As TreeViewItem
                Dim Tag As String

                Tvi = CType(tvwBirthYears.SelectedItem, TreeViewItem)
                Tag = CStr(Tvi.Tag)
                ' The context menu opens only for title nodes; setting Handled on any other
                ' selection stops it from appearing.
                If Tag.StartsWith(cIdTag) Then
                    Dim thisPid As String
                    Dim profile As clsProfile
                    thisPid = Tag.Substring(cIdTag.Length).Split("|")(1)
                    profile = m_Dict(thisPid)
                    ' The Episodes command is offered only when the title contains episode
                    ' dividers.
                    cmnuEpisodes.IsEnabled = (HasEpisodes(profile))
                Else
                    e.Handled = True
                End If
            Else
                e.Handled = True
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub tvwBirthYears_KeyDown(sender As Object,
     e As Input.KeyEventArgs) Handles tvwBirthYears.KeyDown

        Try
            If e.Key = Key.Delete Then
                ' With HideHandled on, a name node that is being marked handled (its Tag still the
                ' "Name=" string) is hidden at once instead of waiting for a rebuild.
                If clsSettings.HideHandled AndAlso
                 TypeOf CType(tvwBirthYears.SelectedItem, TreeViewItem).Tag Is String AndAlso
                 CStr(CType(tvwBirthYears.SelectedItem, TreeViewItem).Tag).StartsWith(cNameTag) Then
                    CType(tvwBirthYears.SelectedItem,
                     TreeViewItem).Visibility =
                     Visibility.Collapsed
                End If
                ' Delete toggles: a normal name node becomes handled and a handled one is
                ' restored.
                ChangeExclusion(CType(tvwBirthYears.SelectedItem,
                 TreeViewItem))
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub tvwBirthYears_MouseDoubleClick(
            sender As Object,
            e As Input.MouseButtonEventArgs) _
        Handles tvwBirthYears.MouseDoubleClick

        Try
            If Not IsNothing(tvwBirthYears.SelectedItem) Then
                Dim Tvi = CType(tvwBirthYears.SelectedItem,
                 TreeViewItem)
                If TypeOf Tvi.Tag Is String Then
                    Dim sgn = CStr(Tvi.Tag)
                    If sgn.StartsWith(cIdTag) Then
                        ' Split on the full Tag "ID=|abc|1999" gives "ID=", "abc", "1999", so
                        ' index 1 is the profile ID.
                        Dim thisPid = sgn.Split("|")(1)
                        ' The UseHttpJolie flag, set from the Ping in MainWindow_Loaded or from
                        ' the settings window, picks which class selects the profile.
                        If clsSettings.UseHttpJolie = True Then
                            clsJolie.SelectProfile(thisPid)
                        Else
                            clsNoJolie.SelectProfile(thisPid)
                        End If
                    End If
                End If
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub tvwBirthYears_MouseRightButtonDown(
            sender As Object,
            e As Input.MouseButtonEventArgs) _
        Handles tvwBirthYears.MouseRightButtonDown

        Try
            If TypeOf e.Source Is TreeViewItem Then
                Dim tviSource As TreeViewItem
                tviSource = DirectCast(e.Source, TreeViewItem)
                If Not IsNothing(tviSource) Then
                    ' Right-clicking selects the node first, because the context-menu commands
                    ' read SelectedItem.
                    tviSource.IsSelected = True
                End If
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' First pass on a background thread: records every cast and crew credit with a known birth
    ''' year, reporting the index of each profile to the bar. The Progress object was created on the
    ''' UI thread, so its callback runs there.
    ''' </summary>
    Private Async Sub Step_1()
        Try
            Dim objProgress As IProgress(Of Integer) = New Progress(Of Integer)(
             Sub(value)
                 pbarLoad.Value = value
             End Sub)
            ' The bar's maximum is the last index reported, Count - 1.
            pbarLoad.Maximum = m_Dict.Count - 1
            pbarLoad.Value = 0
            pbarLoad.Foreground = Brushes.Orange
            Await Task.Run(
             Sub()
                 For lngIndex As Integer = 0 To m_Dict.Count - 1
                     objProgress.Report(lngIndex)
                     Dim profile = m_Dict.Values(lngIndex)
                     For Each Actor In profile.Cast
                         ' Year 0 is skipped here; Step_2 adds those credits, but only for names
                         ' this pass has already seen.
                         If Actor.BirthYear > 0 Then
                             If Actor.Uncredited Then
                                 AddPerson(Actor.FullName,
                                           Actor.BirthYear,
                                           $"{profile.ID}|Uncredited Actor")
                             Else
                                 AddPerson(Actor.FullName,
                                           Actor.BirthYear,
                                           $"{profile.ID}|Actor")
                             End If
                         End If
                     Next
                     For Each Credit In profile.Crew
                         If Credit.BirthYear > 0 Then
                             AddPerson(Credit.FullName,
                                       Credit.BirthYear,
                                       $"{profile.ID}|{Credit.CreditSubtype()}")
                         End If
                     Next
                 Next
             End Sub)
            ' Runs after the Await has finished the whole first pass, so Step_2 sees a complete
            ' m_Names.
            Step_2()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Second pass: adds credits without a birth year, under year 0, for names already known from
    ''' Step_1. A name with one real year plus unknown-year credits therefore has two years and
    ''' qualifies for the tree.
    ''' </summary>
    Private Async Sub Step_2()
        Dim objProgress As IProgress(Of Integer) = New Progress(Of Integer)(
         Sub(value)
             pbarLoad.Value = value
             ' The status switches when the last index but one is reported; for example with 500
             ' profiles this happens at index 498.
             If value = m_Dict.Count - 2 Then
                 txtShowProcessing.Background = Brushes.Pink
                 txtShowProcessing.Text = "Building treeview ..."
             End If
         End Sub)
        Try
            pbarLoad.Maximum = m_Dict.Count - 1
            pbarLoad.Value = 0
            pbarLoad.Foreground = Brushes.LightBlue
            Await Task.Run(
             Sub()
                 For lngIndex As Integer = 0 To m_Dict.Count - 1
                     objProgress.Report(lngIndex)
                     Dim profile = m_Dict.Values(lngIndex)
                     For Each Actor In profile.Cast
                         ' Cast entries without a year are always recorded as "Actor" here, with
                         ' no separate uncredited type.
                         If m_Names.ContainsKey(Actor.FullName) AndAlso
                          Actor.BirthYear = 0 Then
                             AddPerson(Actor.FullName,
                                       0,
                                       $"{profile.ID}|Actor")
                         End If
                     Next
                     For Each Credit In profile.Crew
                         If m_Names.ContainsKey(Credit.FullName) AndAlso
                          Credit.BirthYear = 0 Then
                             AddPerson(Credit.FullName,
                                       0,
                                       $"{profile.ID}|{Credit.CreditSubtype()}")
                         End If
                     Next
                 Next
             End Sub)
            Step_3()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A short background pause that posts a pink status background to the UI thread, after which
    ''' Step_4 builds the tree on the UI thread.
    ''' </summary>
    Private Async Sub Step_3()
        Dim objProgress As IProgress(Of Integer) = New Progress(Of Integer)(
         Sub(value)
             txtShowProcessing.Background = Brushes.Pink
         End Sub)
        Await Task.Run(
         Sub()
             Thread.Sleep(100)
             objProgress.Report(0)
         End Sub)
        Step_4()
    End Sub

End Class

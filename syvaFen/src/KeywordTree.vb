' Loads every keyword into memory, keyed by ID, and edits them as a tree in which superior ID 0
' marks a root. Edits go through addKeyword, changeKeywordText, changeKeywordSuperiorID and
' removeKeywordSubtree, or through a TreeNode copy from getTreeWinGUI that updateFromTreeWinGUI
' reads back. These edits only change objects and flags; storeChanges writes them later, deletions
' first. New keywords get temporary IDs from 2000000000 upward, and any ID at or above that limit
' is treated as having no database row. Each keyword caches a "Superior > Child" hierarchy text,
' which fillHierarchy rebuilds for the whole tree.
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports calratorLib.calratorBasic

''' <summary>searches and sorts keywords, and assembles tree of keywords</summary>
Public Class KeywordTree
    
    ''' <summary>
    ''' Maps keyword ID (Long) to Keyword, including keywords marked deleted until storeDeletes
    ''' removes them.
    ''' </summary>
    Private Keywords As SortedList
    ''' <summary>
    ''' IDs below this limit are database serials; addKeyword hands out IDs from here upward, one
    ''' per call.
    ''' </summary>
    Private tempIdMin As Long = 2000000000
    Private tempID As Long = tempIdMin

    Friend Sub New()
        Keywords = New SortedList
        readTree()
    End Sub

    Private Sub readTree()
        Dim row As DataRow
        ' Reads all Keyword rows; a NULL superior becomes 0, making that keyword a root.
        Dim keywordTab As DataTable = KnowEnv.libDbRow.rowSelect("Keyword", "", "", "", "buildTree", False, False)

        For Each row In keywordTab.Rows
            Dim kw As New Keyword(CType(row("kwdKeywordSer"), Long), _
                CType(IIf(row.IsNull("kwdKeywordSerSuperior"), 0, row("kwdKeywordSerSuperior")), Long), _
                CType(row("kwdKeywordMixedcase"), String), _
                CType(row("kwdRev"), Long))
            Keywords.Add(kw.ID, kw)
        Next

        ' The result is discarded. Because deleted keywords are included, this call throws
        ' KnowException when some keyword cannot be reached from a root (a cycle or a missing
        ' superior), so a broken structure is rejected at load time.
        getKeywordSubtree(0, True, True)

        ' build hierarchy texts
        fillHierarchy()
    End Sub

    ''' <summary>
    ''' Rebuilds every live keyword's hierarchy text top-down using a queue. A keyword whose
    ''' superior has no text yet goes to the back and is retried after the others. Deleted keywords
    ''' keep their old text.
    ''' </summary>
    Private Sub fillHierarchy()
        Dim admissible As Queue = New Queue
        Dim kw As Keyword
        For Each kw In Keywords.Values
            If Not kw.myIsDeleted Then
                ' Texts are cleared first so that Nothing reliably means "not built yet" to
                ' getHierarchy1Kw; a root keyword with an empty text gives "".
                kw.HierarchyText = Nothing
                admissible.Enqueue(kw)
            End If
        Next

        kw = Nothing
        If admissible.Count > 0 Then kw = CType(admissible.Dequeue, Keyword)
        While Not kw Is Nothing
            Dim hier As String = getHierarchy1Kw(kw)
            If hier Is Nothing Then
                admissible.Enqueue(kw)
            Else
                kw.HierarchyText = hier
            End If

            kw = Nothing
            If admissible.Count > 0 Then kw = CType(admissible.Dequeue, Keyword)
        End While
    End Sub

    ''' <summary>
    ''' Returns Nothing when the superior's text is not built yet, which tells fillHierarchy to retry.
    ''' Example: superior text "Tools" and own text "Hammer" give "Tools &gt; Hammer".
    ''' </summary>
    Private Function getHierarchy1Kw(ByVal _kw As Keyword) As String
        Dim superiorID As Long = _kw.SuperiorID
        If superiorID = 0 Then Return _kw.Text
        Dim superiorHierarchy As String = CType(Keywords(superiorID), Keyword).HierarchyText
        If superiorHierarchy Is Nothing Then Return Nothing
        Return superiorHierarchy & " > " & _kw.Text
    End Function

    ''' <summary>creates GUI tree from keyword tree structure</summary>
    ''' <returns>array of TreeNodes as GUI tree</returns>
    Public Function getTreeWinGUI() As TreeNode()
        ' Creates TreeNodes parent-first: a keyword whose superior has no node yet is requeued.
        ' Each node's Tag holds its Keyword, and updateFromTreeWinGUI relies on that link.
        Dim guiTree As TreeNode()
        Dim admissible As Queue = New Queue(Keywords.Values)
        Dim treeNodes As Hashtable = New Hashtable
        Dim loopGuard As Integer = 0

        Dim kw As Keyword
        Dim node As TreeNode
        Dim rootCount As Integer = 0
        While admissible.Count > 0
            loopGuard += 1
            ' The loop allows ten dequeues per keyword; with 5 keywords the 51st dequeue throws,
            ' treating endless requeueing as an invalid structure.
            If loopGuard > Keywords.Count * 10 Then Throw New KnowException("#know#kwErrInvKwStructure")
            kw = CType(admissible.Dequeue, Keyword)
            If Not kw.myIsDeleted Then
                If kw.SuperiorID = 0 Then
                    node = New TreeNode(kw.Text)
                    node.Tag = kw
                    treeNodes.Add(kw.ID, node)
                    rootCount += 1
                ElseIf treeNodes.ContainsKey(kw.SuperiorID) Then
                    node = New TreeNode(kw.Text)
                    node.Tag = kw
                    treeNodes.Add(kw.ID, node)
                    CType(treeNodes(kw.SuperiorID), TreeNode).Nodes.Add(node)
                Else
                    admissible.Enqueue(kw)
                End If
            End If
        End While

        Dim n As Integer = 0
        ' The roots counted in the loop size the array. Parentless nodes then fill it in Hashtable
        ' order, so root order is not tied to ID or text.
        ReDim guiTree(rootCount - 1)
        For Each node In treeNodes.Values
            If node.Parent Is Nothing Then
                guiTree(n) = node
                n += 1
            End If
        Next
        Return guiTree
    End Function

    ''' <summary>reads GUI tree back into keyword tree structure (integrates changes)</summary>
    ''' <param name="_rootNodes">array of TreeNodes as GUI tree (root)</param>
    Public Sub updateFromTreeWinGUI(ByVal _rootNodes As TreeNode())
        Dim kw As Keyword
        ' Every known ID starts out as unused. IDs still listed after the walk belong to keywords
        ' absent from the GUI tree, and their subtrees are removed.
        Dim unusedIDs As New ArrayList
        For Each kw In Keywords.Values
            unusedIDs.Add(kw.ID)
        Next

        ' The walk is breadth-first, so a parent node is handled before its children. A new child
        ' can therefore read its parent's Tag, which was set just below when the parent was itself
        ' new.
        Dim admissible As Queue = New Queue(_rootNodes)
        While admissible.Count > 0
            Dim node As TreeNode = CType(admissible.Dequeue, TreeNode)
            ' A node without a Tag was created in the GUI and becomes a new keyword with a
            ' temporary ID; for a root node parentID stays 0.
            If node.Tag Is Nothing Then
                Dim parentID As Long
                If Not node.Parent Is Nothing Then parentID = CType(node.Parent.Tag, Keyword).ID
                kw = addKeyword(node.Text, parentID)
                node.Tag = kw
            Else

                kw = CType(node.Tag, Keyword)
                ' The change methods are called only for real differences, so unchanged keywords
                ' keep myHasChanges False and are not rewritten by storeOthers.
                If node.Text <> kw.Text Then changeKeywordText(kw.ID, node.Text)

                Dim supID As Long = 0
                If Not node.Parent Is Nothing Then supID = CType(node.Parent.Tag, Keyword).ID
                ' changeKeywordSuperiorID throws if the new parent lies inside this keyword's own
                ' subtree.
                If supID <> kw.SuperiorID Then changeKeywordSuperiorID(kw.ID, supID)

                unusedIDs.Remove(kw.ID)
            End If

            Dim subnode As TreeNode
            For Each subnode In node.Nodes
                admissible.Enqueue(subnode)
            Next
        End While

        Dim unusedID As Long
        ' removeKeywordSubtree throws KnowExceptionKwInUse if any keyword in the subtree is used.
        ' That exception ends this method before fillHierarchy runs.
        For Each unusedID In unusedIDs
            removeKeywordSubtree(unusedID)
        Next

        ' During the walk, each keyword's text was built from its superior's cached text, which
        ' may itself have been stale, so all texts are rebuilt here.
        fillHierarchy()
    End Sub

    ''' <summary>
    ''' The superior must be 0 or a known ID. The first call returns ID 2000000000 and the next
    ''' 2000000001, each flagged changed with revision 0. Its hierarchy text is built at once from
    ''' the superior's cached text.
    ''' </summary>
    Public Function addKeyword(ByVal _text As String, ByVal _superiorID As Long) As Keyword
        If (_superiorID <> 0 And Not Keywords.ContainsKey(_superiorID)) Then _
            Throw New KnowException("#know#kwErrSuperiorIdDoesNotEx")

        Dim kw As Keyword = New Keyword(tempID, _superiorID, _text, 0)
        kw.myHasChanges = True
        tempID += 1
        Keywords.Add(kw.ID, kw)
        kw.HierarchyText = getHierarchy1Kw(kw)

        Return kw
    End Function

    ''' <summary>
    ''' First checks that the new superior exists, rewrapping the lookup error. It then refuses a
    ''' superior inside the keyword's own subtree: moving A under its grandchild C would form A &gt;
    ''' B &gt; C &gt; A. The subtree includes the keyword itself, so a keyword cannot become its own
    ''' superior.
    ''' </summary>
    Public Sub changeKeywordSuperiorID(ByVal _id As Long, ByVal _newSuperior As Long)
        If _newSuperior <> 0 Then
            Try
                getKeywordForID(_newSuperior)
            Catch ex As KnowException
                Throw New KnowException(ex, "#know#kwErrSearchForSup", ex.Message)
            End Try
        End If

        Dim kw As Keyword = getKeywordForID(_id)
        Dim subtree As SortedList = getKeywordSubtree(_id, False, True)
        If subtree.ContainsKey(_newSuperior) Then Throw New KnowException("#know#kwErrKwLoopRejected")

        kw.SuperiorID = _newSuperior
        ' Only this keyword's text is refreshed; its descendants keep their old hierarchy text
        ' until fillHierarchy runs.
        kw.HierarchyText = getHierarchy1Kw(kw)
    End Sub

    Public Sub changeKeywordText(ByVal _id As Long, ByVal _text As String)
        Dim kw As Keyword = getKeywordForID(_id)
        kw.Text = _text
        kw.HierarchyText = getHierarchy1Kw(kw)
    End Sub

    ''' <summary>
    ''' Marks the keyword and all its descendants deleted in memory; their rows are removed in
    ''' storeDeletes. The usage check comes first, so nothing is marked if any keyword in the
    ''' subtree is used.
    ''' </summary>
    Public Sub removeKeywordSubtree(ByVal _id As Long)
        Dim usageMsg As String = checkKeywordInUse(_id)
        If usageMsg <> "" Then Throw New KnowExceptionKwInUse("#know#kwErrKwInUse", usageMsg)
        Dim subtree As SortedList = getKeywordSubtree(_id, True)

        Dim kw As Keyword
        For Each kw In subtree.Values
            kw.myIsDeleted = True
        Next
    End Sub

    ''' <summary>
    ''' Walks the subtree in path order and returns "ID/text" of the first keyword with KeywordUsage
    ''' rows, or an empty string if none has any. Temporary IDs are skipped because they have no
    ''' rows yet.
    ''' </summary>
    Public Function checkKeywordInUse(ByVal _id As Long) As String
        Dim kw As Keyword = getKeywordForID(_id)
        Dim subtree As SortedList = getKeywordSubtree(_id, True)
        For Each kw In subtree.Values
            If kw.myID < tempIdMin Then
                Dim usage As Long = CType(KnowEnv.libDbRow.scalarSelect("KeywordUsage", "kwuKeywordSer=" & kw.myID, "count(*)", "checkKwUsage"), Long)
                If usage > 0 Then Return kw.myID & "/" & kw.myText
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' A node without a Tag exists only in the GUI, so it cannot be in use.
    ''' </summary>
    Public Function checkKeywordInUse(ByVal _node As TreeNode) As String
        Dim kw As Keyword = CType(_node.Tag, Keyword)
        If kw Is Nothing Then Return ""
        Return checkKeywordInUse(kw.ID)
    End Function

    ''' <summary>
    ''' Deletions are written first, so deleted keywords are gone from the map before storeOthers
    ''' inserts and updates.
    ''' </summary>
    Public Sub storeChanges()
        storeDeletes()
        storeOthers()
    End Sub

    ''' <summary>
    ''' Collects only the topmost deleted keyword of each deleted branch: a root, or one whose
    ''' superior is still live. This handles each branch exactly once.
    ''' </summary>
    Private Sub storeDeletes()
        Dim deletionRoots As ArrayList = New ArrayList
        Dim kw As Keyword
        For Each kw In Keywords.Values
            If kw.myIsDeleted Then
                If kw.mySuperiorID = 0 Then
                    deletionRoots.Add(kw)
                ElseIf Not CType(Keywords(kw.mySuperiorID), Keyword).myIsDeleted Then
                    deletionRoots.Add(kw)
                End If
            End If
        Next

        For Each kw In deletionRoots
            Dim subTree As SortedList = getKeywordSubtree(kw.myID, True, True)
            Dim n As Integer
            ' In path-key order a parent's key ("5:7") sorts before its descendants' keys
            ' ("5:7:9"). Walking backwards therefore removes children before their parent.
            For n = subTree.Count - 1 To 0 Step -1
                Dim kwX As Keyword = CType(subTree.GetByIndex(n), Keyword)
                ' Temporary keywords have no rows, so they are only dropped from the map. Database
                ' keywords lose their KeywordUsage rows before the Keyword row is deleted with its
                ' revision.
                If kwX.myID < tempIdMin Then
                    KnowEnv.libDbRow.setDelete("KeywordUsage", "kwuKeywordSer=" & kwX.myID)
                    KnowEnv.libDbRow.rowDelete("Keyword", kwX.myID, kwX.myRev)
                End If
                Keywords.Remove(kwX.myID)
            Next
        Next
    End Sub

    Private Sub storeOthers()
        ' The path-sorted walk visits a superior before its descendants. Take a new parent
        ' 2000000000 with a new child 2000000001: the parent is inserted first, say as 57, and the
        ' child is repointed to 57 before its own insert.
        Dim sortedTree As SortedList = getKeywordSubtree(0, True)
        Dim newKeywords As ArrayList = New ArrayList
        Dim kw As Keyword
        Dim kwX As Keyword
        For Each kw In sortedTree.Values
            If kw.myHasChanges Then
                ' A root's superior is passed as Nothing rather than 0, matching readTree, which
                ' reads a null superior as 0.
                Dim nameValues As ListDictionary = KnowEnv.libDbRow.buildNameValueListFromPairs("Keyword", _
                    "kwdKeywordLowercase", kw.Text.ToLower, _
                    "kwdKeywordMixedcase", kw.Text, _
                    "kwdKeywordSerSuperior", IIf(kw.SuperiorID = 0, Nothing, kw.SuperiorID))

                If kw.ID < tempIdMin Then
                    ' rowUpdate receives the current revision, and the revision it returns is kept
                    ' for the next update or delete.
                    kw.myRev = KnowEnv.libDbRow.rowUpdate("Keyword", CType(kw.ID, String), kw.myRev, nameValues)
                Else
                    Dim newID As Long = KnowEnv.libDbRow.rowInsert("Keyword", nameValues)
                    ' Every keyword pointing at the temporary ID is repointed and flagged changed.
                    ' Children come later in the walk, so they are written with the real superior.
                    For Each kwX In Keywords.Values
                        If kwX.mySuperiorID = kw.myID Then
                            kwX.mySuperiorID = newID
                            kwX.myHasChanges = True
                        End If
                    Next

                    ' oldID keeps the temporary key so the map entry can be moved to the new ID
                    ' after the walk. A freshly inserted row is taken as revision 1.
                    kw.oldID = kw.myID
                    kw.myID = newID
                    kw.myRev = 1

                    newKeywords.Add(kw)
                End If

                kw.myHasChanges = False
            End If
        Next

        ' The map is re-keyed only after the walk: the temporary entry is removed and re-added
        ' under the database ID.
        For Each kw In newKeywords
            Keywords.Remove(kw.oldID)
            Keywords.Add(kw.ID, kw)
        Next
    End Sub

    Friend Function getKeywordForID(ByVal _id As Long) As Keyword
        If Not Keywords.ContainsKey(_id) Then Throw New KnowException("#know#kwErrIdDoesNotEx", CType(_id, String))
        Return CType(Keywords(_id), Keyword)
    End Function

    ''' <summary>
    ''' Gathers a keyword and all its descendants by repeated passes over Keywords until a pass adds
    ''' nothing. Each found keyword gets a colon path from the start: start 5 with child 7 and
    ''' grandchild 9 gives "5", "5:7" and "5:7:9". With _sortTree these paths are the keys, so
    ''' parents sort before descendants; otherwise the keys are IDs. An unknown ID gives an empty
    ''' list.
    ''' </summary>
    Private Function getKeywordSubtree(ByVal _id As Long, ByVal _sortTree As Boolean, Optional ByVal _includeDeleteds As Boolean = False) As SortedList
        Dim keySubtree As New SortedList
        Dim subTree As Hashtable = New Hashtable
        If _id = 0 Then
            ' For 0 the start itself is not added and its path prefix is empty, so root 5 gets key
            ' ":5" and its child 7 gets ":5:7".
            subTree.Add(CType(0, Long), "")
        ElseIf Keywords.ContainsKey(_id) Then
            subTree.Add(_id, CType(_id, String))
            If _sortTree Then
                keySubtree.Add(CType(_id, String), Keywords(_id))
            Else
                keySubtree.Add(_id, Keywords(_id))
            End If
        Else
            Return keySubtree
        End If

        Dim n As Long = -1
        Dim kwX As Keyword
        While Not n = keySubtree.Count
            n = keySubtree.Count
            For Each kwX In Keywords.Values
                ' Deleted keywords are skipped unless requested. Their descendants are then
                ' skipped too, since they never find their superior in subTree.
                If (Not kwX.myIsDeleted Or _includeDeleteds) _
                    AndAlso subTree.ContainsKey(kwX.mySuperiorID) _
                    And Not subTree.ContainsKey(kwX.myID) Then

                    subTree.Add(kwX.myID, subTree(kwX.mySuperiorID) & ":" & kwX.myID)
                    If _sortTree Then
                        keySubtree.Add(subTree(kwX.myID), Keywords(kwX.myID))
                    Else
                        keySubtree.Add(kwX.myID, Keywords(kwX.myID))
                    End If
                End If
            Next
        End While

        ' When the whole tree is scanned including deleted keywords, any keyword not reached from
        ' a root makes the counts differ and throws.
        If _includeDeleteds And _id = 0 And Not Keywords.Count = keySubtree.Count Then _
            Throw New KnowException("#know#kwErrIllegalKwStruct")

        Return keySubtree
    End Function

    ''' <summary>
    ''' Lists the subtree in path order, indenting two spaces per colon in the key; from start 0,
    ''' key ":5:7" gives four spaces. Each line shows ID=text&gt;superior padded to 50 characters,
    ''' then the hierarchy text or a deleted marker. _indent is added after each line break.
    ''' </summary>
    Public Function dumpTree(ByVal _title As String, ByVal _indent As String, Optional ByVal _startID As Long = 0) As String
        Dim info As String = ""
        Dim kw As Keyword
        info = _indent & "TreeDump" & IIf(_title = "", "", " ") & _title
        Dim sortedTree As SortedList = getKeywordSubtree(_startID, True, True)
        Dim n As Integer
        For n = 0 To sortedTree.Count - 1
            Dim dumpX As String = ""
            kw = CType(sortedTree.GetByIndex(n), Keyword)
            Dim colonSeq As String = System.Text.RegularExpressions.Regex.Replace(CType(sortedTree.GetKey(n), String), "[^:]", "")
            dumpX &= New String(" "c, colonSeq.Length * 2) & kw.myID & "=" & kw.myText & ">" & kw.mySuperiorID
            dumpX = dumpX.PadRight(50)
            If kw.myIsDeleted Then
                dumpX &= "DELETED!!!"
            Else
                dumpX &= "(" & kw.HierarchyText & ")"
            End If
            info &= ControlChars.CrLf & dumpX
        Next
        info = System.Text.RegularExpressions.Regex.Replace(info, "(?m)\n", "$&" & _indent)
        Return info
    End Function
End Class

''' <summary>represents a keyword and its position in the keyword tree</summary>
Public Class Keyword
    ''' <summary>
    ''' The fields are Friend so KeywordTree can read and change them directly. The ID, SuperiorID
    ''' and HierarchyText properties throw once the keyword is marked deleted, while Text does not.
    ''' </summary>
    Friend myID As Long
    Friend myText As String
    Friend mySuperiorID As Long
    Friend myHierarchy As String = ""
    ''' <summary>
    ''' Set by the SuperiorID and Text setters and cleared by storeOthers after the keyword is
    ''' written.
    ''' </summary>
    Friend myHasChanges As Boolean = False
    Friend myIsDeleted As Boolean = False
    Friend myRev As Long
    ''' <summary>
    ''' Holds the temporary ID after insertion until the map is re-keyed.
    ''' </summary>
    Friend oldID As Long

    Friend Sub New(ByVal _ID As Long, ByVal _superiorID As Long, ByVal _text As String, ByVal _rev As Long)
        myID = _ID
        myText = _text
        mySuperiorID = _superiorID
        myRev = _rev
    End Sub

    Public Overrides Function ToString() As String
        ' Reads the hierarchy field directly, so it also works for deleted keywords.
        Return myText & "  (" & myHierarchy & ")"
    End Function

    Public ReadOnly Property ID() As Long
        Get
            checkDeleted()
            Return myID
        End Get
    End Property

    Public Property SuperiorID() As Long
        Get
            checkDeleted()
            Return mySuperiorID
        End Get
        Set(ByVal _value As Long)
            checkDeleted()
            mySuperiorID = _value
            myHasChanges = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike SuperiorID and Text, setting this derived text does not flag the keyword as changed,
    ''' because it is never written to the database.
    ''' </summary>
    Public Property HierarchyText() As String
        Get
            checkDeleted()
            Return myHierarchy
        End Get
        Set(ByVal _value As String)
            checkDeleted()
            myHierarchy = _value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return myText
        End Get
        Set(ByVal _value As String)
            myText = _value
            myHasChanges = True
        End Set
    End Property

    Private Sub checkDeleted()
        If myIsDeleted Then Throw New KnowException("#know#kwErrIsDeleted")
    End Sub

End Class

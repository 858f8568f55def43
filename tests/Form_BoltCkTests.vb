' The jobs of Form_BoltCk on the stand-in loaded from Model.txt
<TestFixture>
Public Class Form_BoltCkTests
    Private oForm As Form_BoltCk

    <SetUp>
    Public Sub SetUp()
        ' The variable must be set before New SldWorks, whose constructor reads it. The
        ' module-level swApplication is replaced so that both the form and the module functions
        ' see this model.
        Environment.SetEnvironmentVariable("SW_STUB_MODEL", IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "Model.txt"))
        swApplication = New SldWorks
        oForm = New Form_BoltCk
        ' Showing the form makes its buttons visible, which PerformClick needs before it raises
        ' Click.
        oForm.Show()
    End Sub

    <TearDown>
    Public Sub TearDown()
        oForm.Dispose()
    End Sub

    ' ListView1's rows, cells joined by "|"
    Private Function GetRows() As String()
        Dim strRows As New List(Of String)
        For Each oItem As ListViewItem In oForm.ListView1.Items
            ' SubItems begins with the item's own text, so each joined row starts with the first
            ' column.
            strRows.Add(String.Join("|", oItem.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(oSub) oSub.Text)))
        Next
        Return strRows.ToArray
    End Function

    ' Names of what the job highlighted
    Private Function GetSelected() As String()
        Dim selMgr As SelectionMgr = swApplication.ActiveDoc.SelectionManager
        Dim strNames(selMgr.GetSelectedObjectCount2(-1) - 1) As String
        For i As Integer = 1 To strNames.Length
            Dim oSel As Object = selMgr.GetSelectedObject6(i, -1)
            ' Features carry their name in Name and components in Name2; the late-bound call reads
            ' whichever applies.
            strNames(i - 1) = If(TypeOf oSel Is Feature, oSel.Name, oSel.Name2)
        Next
        Return strNames
    End Function

    ' Clicks the button, then checks ListView1's rows and what was highlighted
    Private Sub CkJob(ByVal oButton As Button, ByVal strRows() As String, ByVal strSelected() As String)
        oButton.PerformClick()
        Assert.That(GetRows, [Is].EqualTo(strRows))
        Assert.That(GetSelected, [Is].EqualTo(strSelected))
    End Sub

    <Test>
    Public Sub Main_OpensTheForm_Button1ClosesIt()
        Dim oShown As Form_BoltCk = Nothing
        Dim onIdle As EventHandler = Sub()
                                         ' Idle fires once Application.Run inside Main starts its
                                         ' loop. The guard makes the handler act once, clicking
                                         ' Button1 on the newest open form so that Run can return.
                                         If oShown IsNot Nothing Then Exit Sub
                                         oShown = Application.OpenForms.Cast(Of Form).Last
                                         oShown.Button1.PerformClick()
                                     End Sub
        ' Cleared so the check on ActiveDoc afterwards proves that Main itself assigned
        ' swApplication.
        swApplication = Nothing
        AddHandler Application.Idle, onIdle
        Try
            Main()
        Finally
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.That(swApplication.ActiveDoc.GetPathName, [Is].EqualTo("asm/Test.SLDASM"))
        Assert.That(oShown, [Is].Not.SameAs(oForm))
        Assert.That(oShown.IsDisposed)
    End Sub

    <Test>
    Public Sub NoDocument_ShowsTheMessage()
        Dim cnt As Integer = 0
        Dim onIdle As EventHandler = Sub()
                                         ' Each idle pass counts and closes every open form except
                                         ' oForm, so no message window keeps the test waiting.
                                         ' Three buttons with no document are expected to give
                                         ' three.
                                         For Each oBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot oForm).ToArray
                                             cnt += 1
                                             oBox.Close()
                                         Next
                                     End Sub
        ' With the variable removed, the new SldWorks loads no document.
        Environment.SetEnvironmentVariable("SW_STUB_MODEL", Nothing)
        swApplication = New SldWorks
        AddHandler Application.Idle, onIdle
        Try
            For Each oButton As Button In {oForm.Button2, oForm.Button3, oForm.Button4}
                oButton.PerformClick()
            Next
        Finally
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.That(cnt, [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub Button2_ListsAndHighlightsTheBolts()
        ' Rows hold number, component name, standard and M size. Sub-1/JIS_Bolt-2 shows that
        ' components below the top level are included, and the highlights follow the row order.
        CkJob(oForm.Button2, {"1|JIS_Bolt-1|JIS|M10", "2|ISO_Bolt-1|ISO|M8", "3|Sub-1/JIS_Bolt-2|JIS|M10", "4|JIS_Bolt-3|JIS|M10"},
              {"JIS_Bolt-1", "ISO_Bolt-1", "Sub-1/JIS_Bolt-2", "JIS_Bolt-3"})
    End Sub

    <Test>
    Public Sub BoltRules_SizeStandardAndToolboxType()
        Assert.That(GetMSize("JIS B 1180 - M10 x 30-N"), [Is].EqualTo("M10"))
        Assert.That(GetMSize("ISO 4017 - M2.5x8"), [Is].EqualTo("M2.5"))
        Assert.That(GetBtype("hex bolt_jis-1"), [Is].EqualTo("JIS"))
        ' JIS is checked before ISO, so a name with both gives JIS.
        Assert.That(GetBtype("ISO_JIS_Bolt-1"), [Is].EqualTo("JIS"))
        Assert.That(GetBtype("iso 4017-1"), [Is].EqualTo("ISO"))
        Assert.That(GetBtype("ANSI_Bolt-1"), [Is].Empty)
        Assert.That(CkToolPart("parts/Missing.SLDPRT"), [Is].EqualTo(-1))
    End Sub

    <Test>
    Public Sub Button3_ListsAndHighlightsTheHoles()
        ' The first field pairs an owner number with a hole number, with 0 standing for the
        ' assembly's own holes.
        CkJob(oForm.Button3, {"0-1|Test.SLDASM|AsmHole1|ISO|M8", "1-1|Plate1-1|P1Hole1|JIS|M10",
                              "1-2|Plate1-1|P1Hole2|JIS|M10", "2-1|Plate2-1|P2Hole1|JIS|M12"},
              {"AsmHole1", "P1Hole1", "P1Hole2", "P2Hole1"})
    End Sub

    <Test>
    Public Sub Button4_ListsAndHighlightsTheBoltsInNoHole()
        CkJob(oForm.Button4, {"1|JIS_Bolt-3|JIS|M10"}, {"JIS_Bolt-3"})
    End Sub

    <Test>
    Public Sub PositionRules_TransformParallelAndOnAxis()
        ' Turned 90 degrees about z, scaled by 2, moved by (1, 2, 3)
        Dim T() As Object = {0, 1, 0, -1, 0, 0, 0, 0, 1, 1, 2, 3, 2, 0, 0, 0}
        ' A box from (1, 1, 1) to (1, 1, 2), so the bolt axis is the z direction through x = 1, y
        ' = 1.
        Dim oBox() As Object = {1, 1, 1, 1, 1, 2}

        ' (1, 2, 0) rotates to (-2, 1, 0), doubles to (-4, 2, 0) and moves to (-3, 4, 3). The
        ' vector gets the rotation only.
        Assert.That(SetMatrixPoint(1, 2, 0, T), [Is].EqualTo({-3, 4, 3}).Within(0.000000001))
        Assert.That(SetMatrixVec(1, 2, 0, T), [Is].EqualTo({-2, 1, 0}).Within(0.000000001))
        Assert.That(SetMatrix({0, 0, 0, 1, 2, 0, 1}, T), [Is].EqualTo({1, 2, 3, -3, 4, 3, 1}).Within(0.000000001))

        ' Parallel, opposite, crossing, slightly tilted
        Assert.That(CkBoxVect(oBox, Nothing, Nothing, Nothing, {0, 0, 1, 0}, {0, 0, 0, 0.001}, {2, -1, 0, 1}), [Is].EqualTo({0, 1}))
        ' An x direction against the z axis has sine 1, so nothing is parallel and the result is
        ' Nothing rather than an empty array.
        Assert.That(CkBoxVect(oBox, Nothing, Nothing, Nothing, {1}, {0}, {0}), [Is].Null)
        ' (1, 1, -4) lies outside the box but on its line, which CkLength does not clip.
        Assert.That(CkLength(oBox, 1, 1, -4), [Is].EqualTo(1))
        Assert.That(CkLength(oBox, 1.001, 1, 1), [Is].EqualTo(0))

        ' The nut's box centre is expected to round to the origin, so no axis is reported.
        Assert.That(GetBoltVec(swApplication.GetOpenDocumentByName("tb/NutM10.SLDPRT")), [Is].Null)
    End Sub

End Class

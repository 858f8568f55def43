' A Windows Forms dialog for the active SolidWorks assembly that lists recognised bolts, lists
' hole wizard features, and reports bolts that match no hole. Each button handler follows the same
' path: check that the active document is an assembly, clear its selection, collect every
' component, and split the components with CkToolPart into tool parts (bolt candidates) and the
' rest. The handler then fills the shared ListView1 through one of the SetListView routines and
' highlights the results by adding them to the model selection. The private Get…Box, Get…Point and
' Get…Vec helpers carry boxes, points and direction vectors through component transforms, using
' the swApplication object for math utilities.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Class Form_BoltCk

    Private Sub Form_BoltCk_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Closes the dialog; no model state is changed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists the bolt components of the active assembly and selects them in the model, so the list
    ''' rows and the highlighted parts correspond one to one.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim aModSw As ModelDoc2
        Dim swAssyDoc As AssemblyDoc

        aModSw = swApplication.ActiveDoc
        ' The OrElse short-circuit keeps GetType from being called when no document is open; parts
        ' and drawings are rejected with a message.
        If aModSw Is Nothing OrElse aModSw.GetType <> _
            swDocumentTypes_e.swDocASSEMBLY Then
            MsgBox("アセンブリではありません")
            aModSw = Nothing
            Exit Sub
        End If
        '' クリア
        aModSw.ClearSelection2(True)
        ' Selection is cleared first so that the later Select3 calls, which append to the
        ' selection, leave only this run's bolts highlighted.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        swAssyDoc = aModSw

        'Assy内のComponent Collectionを獲得
        Dim vComps As Object
        ' With False, GetComponents returns components at every level, so bolts inside
        ' sub-assemblies are examined as well as top-level ones.
        vComps = swAssyDoc.GetComponents(False)


        ' GetToolBolt returns Nothing when no component is classified as a tool part, which leads
        ' to the "cannot recognise bolts" message below.
        Dim oToolComp() As Object = GetToolBolt(vComps)

        Dim maxCount As Integer
        Dim icnt, fcnt, i As Integer

        Dim oBolt() As Object = Nothing
        Dim pComp As Component2
        Dim strBtype, strSize As String
        Dim strDat As String()
        Dim strFile As String
        Dim strName() As String = Nothing
        Dim pDoc As PartDoc
        Dim strDocName As String
        If Not oToolComp Is Nothing Then
            maxCount = oToolComp.Length
            fcnt = 0
            ' A component is kept only if it passes every filter in turn: CktoDoComp is True,
            ' GetBtype gives JIS or ISO, the configuration name holds an "M", the part has a
            ' cosmetic thread, and the name does not contain "nut" after its first character.
            For i = 0 To maxCount - 1
                pComp = oToolComp(i)
                strDocName = pComp.Name2
                If CktoDoComp(pComp) = True Then
                    strBtype = GetBtype(strDocName)
                    If strBtype = "JIS" Or strBtype = "ISO" Then
                        ' The referenced configuration name is treated as the size. IndexOf
                        ' returns -1 when "M" is absent and 0 when it is the first character, so
                        ' only a position of 1 or later passes. For example, "BOLT-M8" gives 5 and
                        ' passes.
                        strSize = pComp.ReferencedConfiguration
                        '' Ｍボルトであれば
                        If strSize.IndexOf("M") > 0 Then
                            ' GetModelDoc returns the part document behind the component;
                            ' IsCosmeticThread is asked about that part, not about the assembly
                            ' instance.
                            pDoc = pComp.GetModelDoc
                            '' Cosmeticがある？
                            If IsCosmeticThread(pDoc) = False Then
                                Continue For
                            Else
                                ' A result of -1 (no "nut") or 0 (name starts with "nut") keeps
                                ' the component. A name such as "HexNut_M8" gives 3 and is
                                ' skipped.
                                If strDocName.IndexOf("nut", _
                                            StringComparison.OrdinalIgnoreCase) <= 0 Then
                                    ' Both arrays grow together by one slot, so strName(fcnt) and
                                    ' oBolt(fcnt) always describe the same component. Each row is
                                    ' name, standard and GetMSize(size), separated by tabs.
                                    ReDim Preserve strName(fcnt), oBolt(fcnt)
                                    strName(fcnt) = strDocName
                                    strName(fcnt) = strName(fcnt) & vbTab & strBtype
                                    strName(fcnt) = strName(fcnt) & vbTab & GetMSize(strSize)
                                    oBolt(fcnt) = pComp
                                    fcnt = fcnt + 1
                                End If
                            End If

                        End If
                    End If
                End If

            Next

            ' When no component passed, both arrays are still Nothing. The list then shows only
            ' its headers and nothing is selected.
            SetListViewBolt(strName)
            SetHilightBolt(aModSw, oBolt)
        Else
            MsgBox("ボルトを認識できません")
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
        swAssyDoc = Nothing
        aModSw = Nothing
    End Sub

    ''' <summary>
    ''' Lists hole wizard features. Rows for the assembly's own features come first, with group "0",
    ''' followed by features of each non-tool component. The matching features are then selected in
    ''' the model.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim aModSw As ModelDoc2
        Dim swAssyDoc As AssemblyDoc
        Dim strDocName As String
        Dim pComp As Component2
        Dim maxcnt, m, k, hcnt As Integer
        Dim cnt As Integer
        Dim dimAry() As String = Nothing
        Dim dimPath As String = Nothing
        Dim wizAry() As String = Nothing
        Dim strName As String = Nothing
        Dim strWiz As String
        Dim strDim As String
        Dim oFeats() As Object = Nothing
        Dim oComp() As Object = Nothing
        Dim oWiz() As Object = Nothing
        Dim oAssy() As Object = Nothing


        aModSw = swApplication.ActiveDoc
        If aModSw Is Nothing OrElse aModSw.GetType <> _
            swDocumentTypes_e.swDocASSEMBLY Then
            MsgBox("アセンブリではありません")
            aModSw = Nothing
            Exit Sub
        End If
        '' クリア
        aModSw.ClearSelection2(True)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        swAssyDoc = aModSw

        'Assy内のComponent Collectionを獲得
        Dim vComps As Object
        vComps = swAssyDoc.GetComponents(False)


        ' GetNotTool keeps components that CkToolPart classifies as 0 and that CktoDoComp accepts.
        Dim oNotComp() As Object = GetNotTool(vComps)

        Dim maxCount As Integer
        Dim icnt, fcnt, i As Integer
        ' With no non-tool components, control jumps straight to the message inside the Else block
        ' before the assembly's own hole features are read. The cursor reset after End If still
        ' runs.
        If oNotComp IsNot Nothing Then maxcnt = oNotComp.Length Else GoTo msgExit

        fcnt = 0
        ''Assy自体のホールウィザード数
        cnt = GetAssyHoleWiz(aModSw, dimAry, oWiz)
        If cnt > 0 Then
            For m = 0 To cnt - 1
                strWiz = dimAry(m)
                dimPath = aModSw.GetPathName
                ReDim Preserve wizAry(fcnt), oAssy(fcnt)
                ' Row format is group, file name and the hole description, separated by tabs. The
                ' group "0" marks the assembly itself, and the file name is taken from the
                ' assembly path.
                wizAry(fcnt) = "0" & vbTab & System.IO.Path.GetFileName(dimPath) & vbTab & strWiz
                oAssy(fcnt) = oWiz(m)
                fcnt = fcnt + 1
            Next
        End If


        ' hcnt numbers only components that have holes. For example, A with 2 holes, B with none
        ' and C with 1 gives rows 1,1 for A and 2 for C.
        hcnt = 1
        For i = 0 To maxcnt - 1
            pComp = oNotComp(i)
            strDocName = pComp.Name2
            ''  ホールウィザードを取得
            cnt = GetHoleWiz(pComp, dimAry, oFeats)
            If cnt > 0 Then
                For k = 0 To cnt - 1
                    strWiz = dimAry(k)

                    ReDim Preserve wizAry(fcnt), oAssy(fcnt)
                    ' Each hole row carries its component group number, so SetListViewHoleWiz can
                    ' number holes per component. wizAry and oAssy stay index-aligned for
                    ' highlighting.
                    wizAry(fcnt) = hcnt.ToString & vbTab & strDocName & vbTab & strWiz
                    oAssy(fcnt) = oFeats(k)
                    fcnt = fcnt + 1
                Next
                hcnt = hcnt + 1
            End If
        Next

        ' wizAry is Nothing only when neither the assembly nor any component produced a hole, and
        ' then the same message as the jump above is shown.
        If wizAry IsNot Nothing Then
            SetListViewHoleWiz(wizAry)
            SetHilightWizH(aModSw, oAssy)
        Else
msgExit:
            MsgBox("ネジ穴を認識できません")
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
        swAssyDoc = Nothing
        aModSw = Nothing
    End Sub

    ''' <summary>
    ''' Checks bolt positions against hole wizard holes. First it collects each qualifying bolt with
    ''' a seven-value record from GetBoltVec and its transform. It then collects every hole point
    ''' and axis in assembly terms. Finally, each bolt is tested against the holes with CkBoxVect
    ''' and CkLength, and the list and selection are left holding only the bolts with no match.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Dim aModSw As ModelDoc2
        Dim swAssyDoc As AssemblyDoc
        Dim oBoltComps() As Object = Nothing
        Dim oBoltCent() As Object = Nothing
        Dim oBolts() As Object = Nothing
        Dim strNames() As String = Nothing
        Dim strName, strSize As String
        Dim oBolt As Component2
        Dim j, i, k As Integer
        Dim strDocName As String
        Dim pDoc As PartDoc
        Dim oDocPoint, oBoxCent As Object
        Dim strNote As String


        aModSw = swApplication.ActiveDoc
        If aModSw Is Nothing OrElse aModSw.GetType <> _
            swDocumentTypes_e.swDocASSEMBLY Then
            MsgBox("アセンブリではありません")
            aModSw = Nothing
            Exit Sub
        End If
        '' クリア
        aModSw.ClearSelection2(True)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        swAssyDoc = aModSw

        'Assy内のComponent Collectionを獲得
        Dim vComps As Object
        vComps = swAssyDoc.GetComponents(False)

        ' The bolt filters below mirror those in Button2, with one more condition: a bolt whose
        ' GetBoltVec result is Nothing is dropped before the cosmetic thread test.
        Dim oToolComp() As Object = GetToolBolt(vComps)

        Dim maxCount, cnt As Integer

        ' Without any tool components, there is nothing to check, so the handler restores the
        ' cursor and exits.
        If oToolComp Is Nothing Then
            MsgBox("ボルトを認識できません")
            Me.Cursor = System.Windows.Forms.Cursors.Default
            swAssyDoc = Nothing
            aModSw = Nothing
            Exit Sub
        End If

        maxCount = oToolComp.Length
        j = 0
        strDocName = ""
        For i = 0 To maxCount - 1
            strNote = ""
            oBolt = oToolComp(i)
            strDocName = oBolt.Name2


            ' The JIS/ISO, "M" position, cosmetic thread and "nut" rules here follow the ones in
            ' Button2.
            If CktoDoComp(oBolt) = True Then
                Dim swMathUtility As MathUtility
                Dim swMathTransform As MathTransform
                Dim varTransformData As Object
                Dim oBtType As String
                Dim configName As String
                Dim stX, stY, stZ As Double
                Dim vecX, vecY, vecZ, vecW As Double
                Dim px As Double
                swMathUtility = swApplication.GetMathUtility
                swMathTransform = swMathUtility.CreateTransform(Nothing)
                oBtType = GetBtype(strDocName)
                If oBtType = "JIS" Or oBtType = "ISO" Then
                    configName = oBolt.ReferencedConfiguration
                    '' Ｍボルトであれば
                    If configName.IndexOf("M") > 0 Then
                        pDoc = oBolt.GetModelDoc
                        oDocPoint = pDoc.GetPartBox(True)
                        ''軸座標を取得
                        oBoxCent = GetBoltVec(pDoc)
                        ' GetBoltVec must return at least four values, because entries 0 to 3 are
                        ' copied into the bolt record below.
                        If oBoxCent Is Nothing Then Continue For
                        '' Cosmeticがある？
                        If IsCosmeticThread(pDoc) = False Then
                            Continue For
                        Else
                            If (strDocName.IndexOf("nut", _
                                        StringComparison.OrdinalIgnoreCase) <= 0) Then
                                ' These three arrays share index j. CkBoxVect and CkLength read
                                ' oBoltCent(i), strNames(i) and oBoltComps(i) as the same bolt.
                                ReDim Preserve oBoltComps(j), oBoltCent(j), strNames(j)
                                oBoltComps(j) = oBolt
                                ' Top-level and nested components take the same steps here: read
                                ' Transform2, format it into strNote, and push the bolt record
                                ' through SetMatrix.
                                If oBolt.GetParent Is Nothing Then
                                    swMathTransform = oBolt.Transform2
                                    ' ArrayData of a SolidWorks MathTransform holds 16 doubles.
                                    ' Each value is passed through marume with 5 and joined with
                                    ' tabs into strNote.
                                    varTransformData = swMathTransform.ArrayData
                                    ''トランスフォームをストリングへ
                                    px = varTransformData(0)
                                    strNote = marume(px, 5).ToString
                                    cnt = varTransformData.length
                                    For k = 1 To cnt - 1
                                        px = varTransformData(k)
                                        strNote = strNote & vbTab & marume(px, 5).ToString
                                    Next
                                    ' The record has seven slots: three start coordinates set to
                                    ' zero, followed by the four values returned by GetBoltVec.
                                    oDocPoint = New Object(6) {}
                                    oDocPoint(0) = 0
                                    oDocPoint(1) = 0
                                    oDocPoint(2) = 0
                                    oDocPoint(3) = oBoxCent(0)
                                    oDocPoint(4) = oBoxCent(1)
                                    oDocPoint(5) = oBoxCent(2)
                                    oDocPoint(6) = oBoxCent(3)

                                    ' The value SetMatrix returns replaces the record and becomes
                                    ' this bolt's entry in oBoltCent, which CkBoxVect and CkLength
                                    ' later receive.
                                    oDocPoint = SetMatrix(oDocPoint, varTransformData)
                                    oBoltCent(j) = oDocPoint

                                Else
                                    swMathTransform = oBolt.Transform2
                                    varTransformData = swMathTransform.ArrayData
                                    ''トランスフォームをストリングへ
                                    px = varTransformData(0)
                                    strNote = marume(px, 5).ToString
                                    cnt = varTransformData.length
                                    For k = 1 To cnt - 1
                                        px = varTransformData(k)
                                        strNote = strNote & vbTab & marume(px, 5).ToString
                                    Next


                                    oDocPoint = New Object(6) {}
                                    oDocPoint(0) = 0
                                    oDocPoint(1) = 0
                                    oDocPoint(2) = 0
                                    oDocPoint(3) = oBoxCent(0)
                                    oDocPoint(4) = oBoxCent(1)
                                    oDocPoint(5) = oBoxCent(2)
                                    oDocPoint(6) = oBoxCent(3)

                                    oDocPoint = SetMatrix(oDocPoint, varTransformData)
                                    oBoltCent(j) = oDocPoint
                                End If

                                ' Entries 0 to 2 of the transformed record are read as a point and
                                ' 3 to 6 as further values. The transformed record must therefore
                                ' still have seven entries.
                                stX = oDocPoint(0)
                                stY = oDocPoint(1)
                                stZ = oDocPoint(2)
                                vecX = oDocPoint(3)
                                vecY = oDocPoint(4)
                                vecZ = oDocPoint(5)
                                vecW = oDocPoint(6)
                                ' Same tab-separated name, standard and size row as Button2, so
                                ' that SetListViewPosi can show it.
                                strNames(j) = strDocName & vbTab & oBtType & vbTab & GetMSize(configName)
                                j = j + 1
                            End If
                        End If

                    End If
                End If
            End If
        Next

        ' The non-tool components are the ones searched for hole wizard points.
        Dim oNotComp() As Object = GetNotTool(vComps)

        Dim maxcnt, m, n As Integer

        Dim strWiz As String
        Dim pComp As Component2
        Dim strDim() As String = Nothing
        Dim hcnt As Integer
        Dim dimAry() As String = Nothing
        Dim strNotNames() As String = Nothing
        Dim oWizX() As Object = Nothing
        Dim oWizY() As Object = Nothing
        Dim oWizZ() As Object = Nothing
        Dim oVecX() As Object = Nothing
        Dim oVecY() As Object = Nothing
        Dim oVecZ() As Object = Nothing
        Dim strWizNames() As String = Nothing
        Dim oPoins(,) As Object = Nothing
        Dim wizpoints As Object



        ' oPoins is read as a 6-by-cnt array: rows 0 to 2 are the hole point x, y, z and rows 3 to
        ' 5 are the axis x, y, z. dimAry(i) names hole i.
        cnt = GetAssyHWizPoint(swApplication, aModSw, dimAry, oPoins)

        ' j restarts at 0 here, because it now indexes the seven parallel hole arrays instead of
        ' the bolt arrays.
        j = 0

        ' Assembly-level holes are stored as returned, with no component transform applied.
        For i = 0 To cnt - 1
            ReDim Preserve oWizX(j), oWizY(j), oWizZ(j), oVecX(j), oVecY(j), oVecZ(j), strWizNames(j)
            oWizX(j) = oPoins(0, i)
            oWizY(j) = oPoins(1, i)
            oWizZ(j) = oPoins(2, i)
            oVecX(j) = oPoins(3, i)
            oVecY(j) = oPoins(4, i)
            oVecZ(j) = oPoins(5, i)
            strWizNames(j) = dimAry(i)
            j = j + 1
        Next

        ' maxcnt is set to 0 on Nothing so that the loop below is skipped instead of failing.
        If oNotComp IsNot Nothing Then maxcnt = oNotComp.Length Else maxcnt = 0

        For i = 0 To maxcnt - 1
            pComp = oNotComp(i)
            strName = pComp.Name2

            ' The call reuses dimAry and oPoins, replacing the previous component's values; each
            ' component's holes are copied out before the next call.
            cnt = GetHWizPoint(swApplication, pComp, dimAry, oPoins)

            For k = 0 To cnt - 1
                ReDim Preserve oWizX(j), oWizY(j), oWizZ(j), oVecX(j), oVecY(j), oVecZ(j), strWizNames(j)
                ' In both branches, the raw local values are first copied in and then overwritten
                ' by GetTransPoint and GetTransVec. The stored point and axis are therefore the
                ' ones passed through this component's Transform2.
                If pComp.GetParent Is Nothing Then
                    wizpoints = New Object(2) {}
                    wizpoints(0) = oPoins(0, k)
                    wizpoints(1) = oPoins(1, k)
                    wizpoints(2) = oPoins(2, k)
                    oWizX(j) = wizpoints(0)
                    oWizY(j) = wizpoints(1)
                    oWizZ(j) = wizpoints(2)
                    oVecX(j) = oPoins(3, k)
                    oVecY(j) = oPoins(4, k)
                    oVecZ(j) = oPoins(5, k)
                    strNote = ""
                    ' strNote is cleared before each transform, because GetTransPoint and
                    ' GetTransVec append the rounded matrix values to it through ByRef.
                    wizpoints = GetTransPoint(swApplication, pComp, oPoins(0, k), oPoins(1, k), oPoins(2, k), strNote)

                    oWizX(j) = wizpoints(0)
                    oWizY(j) = wizpoints(1)
                    oWizZ(j) = wizpoints(2)

                    ' The axis goes through SetMatrixVec, kept separate from the point path in
                    ' SetMatrixPoint.
                    wizpoints = GetTransVec(swApplication, pComp, _
                                                oPoins(3, k), oPoins(4, k), oPoins(5, k), strNote)

                    oVecX(j) = wizpoints(0)
                    oVecY(j) = wizpoints(1)
                    oVecZ(j) = wizpoints(2)
                Else
                    wizpoints = New Object(2) {}
                    wizpoints(0) = oPoins(0, k)
                    wizpoints(1) = oPoins(1, k)
                    wizpoints(2) = oPoins(2, k)
                    oWizX(j) = wizpoints(0)
                    oWizY(j) = wizpoints(1)
                    oWizZ(j) = wizpoints(2)
                    oVecX(j) = oPoins(3, k)
                    oVecY(j) = oPoins(4, k)
                    oVecZ(j) = oPoins(5, k)
                    strNote = ""
                    wizpoints = GetTransPoint(swApplication, pComp, wizpoints(0), wizpoints(1), wizpoints(2), strNote)

                    oWizX(j) = wizpoints(0)
                    oWizY(j) = wizpoints(1)
                    oWizZ(j) = wizpoints(2)

                    wizpoints = GetTransVec(swApplication, pComp, _
                                                oPoins(3, k), oPoins(4, k), oPoins(5, k), strNote)

                    oVecX(j) = wizpoints(0)
                    oVecY(j) = wizpoints(1)
                    oVecZ(j) = wizpoints(2)
                End If

                ' Appending the name last keeps strWizNames(j) aligned with the six coordinate
                ' arrays at the same index.
                strWizNames(j) = dimAry(k)
                j = j + 1

            Next
        Next

        ' strWizNames stays Nothing only when no hole came from the assembly or from any
        ' component.
        If strWizNames Is Nothing Then
            MsgBox("ネジ穴を認識できません")
            Me.Cursor = System.Windows.Forms.Cursors.Default
            swAssyDoc = Nothing
            aModSw = Nothing
            Exit Sub
        End If

        Dim oBox As Object
        Dim lkx, lky, lkz As Double
        Dim kx, ky, kz As Double
        Dim ck As Integer
        Dim ckary() As Integer
        Dim ckLen As Integer
        Dim ckMark As String
        Dim fNot() As Object = Nothing

        ' Matching: CkBoxVect returns indices into the hole arrays for this bolt record. CkLength
        ' is then tried on each indexed hole point until one returns 1.
        j = 0
        If strNames IsNot Nothing Then maxCount = strNames.Length Else maxCount = 0
        ' With no bolts, maxCount is 0, so this becomes ReDim strDim(-1), a zero-length array, and
        ' the loop below does not run.
        ReDim strDim(maxCount - 1)
        For i = 0 To maxCount - 1
            strDocName = strNames(i)
            oBox = oBoltCent(i)
            ckary = CkBoxVect(oBox, oWizX, oWizY, oWizZ, oVecX, oVecY, oVecZ)
            ' -1 stands for "no hole matched", so a bolt with no candidate indices from CkBoxVect
            ' ends up with the × mark.
            ckLen = -1
            If Not ckary Is Nothing Then
                ck = ckary.Length
                For m = 0 To ck - 1
                    ckLen = CkLength(oBox, oWizX(ckary(m)), oWizY(ckary(m)), _
                                     oWizZ(ckary(m)))
                    ' The first hole that returns 1 ends the search; later candidates are not
                    ' tested.
                    If ckLen = 1 Then Exit For
                Next
            End If
            If ckLen = 1 Then

                ckMark = "○"
            Else
                ckMark = "×"

                ' Only unmatched bolts are collected. strNotNames keeps the bolt row format (name,
                ' standard, size) that SetListViewPosi expects.
                ReDim Preserve fNot(j), strNotNames(j)
                fNot(j) = oBoltComps(i)
                strNotNames(j) = strDocName
                j = j + 1
            End If


        Next

        ' If every bolt matched, strNotNames is Nothing, the list shows only headers, and nothing is
        ' highlighted.
        SetListViewPosi(strNotNames)
        ' fNot holds the unmatched bolt components in the same order as strNotNames, so list row n
        ' and the nth selected component agree.
        SetHilightBolt(aModSw, fNot)

        Me.Cursor = System.Windows.Forms.Cursors.Default
        swAssyDoc = Nothing
        aModSw = Nothing
    End Sub
    ''' <summary>
    ''' Applies the component's own Transform2 to oBox through SetMatrix and returns the result. The
    ''' 16 transform values are appended to strX, each preceded by a tab.
    ''' </summary>
    Private Function GetTransBox(ByVal swapp As SldWorks, ByVal swComp As Component2, ByVal oBox As Object, _
                              ByRef strX As String) As Object
        Dim pComp, rComp As Component2

        Dim swMathUtility As MathUtility
        Dim swMathTransform As MathTransform
        Dim varTransformData As Object
        Dim cnt As Integer
        Dim strName As String
        Dim rootName As String
        Dim i As Integer
        Dim sx As Double
        Dim ss As Double
        Dim Etrans As Double


        swMathUtility = swapp.GetMathUtility
        swMathTransform = swMathUtility.CreateTransform(Nothing)
        Dim retValue As Object = Nothing


        strName = swComp.Name2

        swMathTransform = swComp.Transform2
        varTransformData = swMathTransform.ArrayData

        cnt = varTransformData.length
        For i = 0 To cnt - 1
            ss = varTransformData(i)
            strX = strX & vbTab & marume(ss, 5).ToString
        Next

        ' Only this component's transform is applied, with no walk up the parent chain as in
        ' GetParentBox.
        retValue = SetMatrix(oBox, varTransformData)
        GetTransBox = retValue
    End Function
    ''' <summary>
    ''' Boxを最上位アセンブリまでのTransformをかける
    ''' </summary>
    ''' <param name="swapp"></param>
    ''' <param name="swComp"></param>
    ''' <param name="oBox"></param>
    ''' <param name="strX"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentBox(ByVal swapp As SldWorks, ByVal swComp As Component2, ByVal oBox As Object, _
                             ByRef strX As String) As Object
        ' Recursion: each call applies the parent's transform and then repeats with that parent.
        ' The number of transforms applied therefore equals the component's number of ancestors,
        ' so a component two levels deep gets one.
        Dim pComp, rComp As Component2

        Dim swMathUtility As MathUtility
        Dim swMathTransform As MathTransform
        Dim varTransformData As Object
        Dim cnt As Integer
        Dim strName As String
        Dim rootName As String
        Dim i As Integer
        Dim sx As Double
        Dim ss As Double
        Dim Etrans As Double


        swMathUtility = swapp.GetMathUtility
        swMathTransform = swMathUtility.CreateTransform(Nothing)
        Dim retValue As Object = Nothing

        '' 親が無い

        If swComp.GetParent Is Nothing Then
            ' Base case: a component with no parent returns the box it was given unchanged.
            retValue = oBox
            GoTo Finish
        End If

        ' strX collects the rounded values of every ancestor transform, in order from nearest
        ' parent to farthest.
        pComp = swComp.GetParent
        strName = pComp.Name2

        swMathTransform = pComp.Transform2
        varTransformData = swMathTransform.ArrayData

        cnt = varTransformData.length
        For i = 0 To cnt - 1
            ss = varTransformData(i)
            strX = strX & vbTab & marume(ss, 5).ToString
        Next
        Dim poDoc As Object
        poDoc = SetMatrix(oBox, varTransformData)

        ' The box already transformed by this parent is passed on, so the transforms are applied
        ' one after another up the parent chain.
        retValue = GetParentBox(swapp, pComp, poDoc, strX)
Finish:
        GetParentBox = retValue
    End Function
    ''' <summary>
    ''' Applies the component's Transform2 to a point given as three separate values and returns
    ''' SetMatrixPoint's result. The rounded transform values are appended to strX.
    ''' </summary>
    Private Function GetTransPoint(ByVal swapp As SldWorks, ByVal swComp As Component2, _
                           ByVal oPointX As Object, ByVal oPointY As Object, ByVal oPointZ As Object, ByRef strX As String) As Object
        Dim pComp As Component2

        Dim swMathUtility As MathUtility
        Dim swMathTransform As MathTransform
        Dim varTransformData As Object
        Dim cnt As Integer
        Dim strName As String
        Dim rootName As String
        Dim i As Integer
        Dim sx As Double
        Dim ss As Double
        Dim Etrans As Double
        Dim retDoc(2) As Object

        swMathUtility = swapp.GetMathUtility
        swMathTransform = swMathUtility.CreateTransform(Nothing)

        strName = swComp.Name2


        swMathTransform = swComp.Transform2
        varTransformData = swMathTransform.ArrayData

        cnt = varTransformData.length
        For i = 0 To cnt - 1
            ss = varTransformData(i)
            strX = strX & vbTab & marume(ss, 5).ToString
        Next

        ' retDoc is replaced by whatever SetMatrixPoint returns, so the three-slot declaration
        ' does not limit the result's size.
        retDoc = SetMatrixPoint(oPointX, oPointY, oPointZ, varTransformData)

        Return retDoc
    End Function
    ''' <summary>
    ''' Same steps as GetTransPoint, but the three values are treated as a direction and passed to
    ''' SetMatrixVec.
    ''' </summary>
    Private Function GetTransVec(ByVal swapp As SldWorks, ByVal swComp As Component2, _
                          ByVal oPointX As Object, ByVal oPointY As Object, ByVal oPointZ As Object, ByRef strX As String) As Object
        Dim pComp As Component2

        Dim swMathUtility As MathUtility
        Dim swMathTransform As MathTransform
        Dim varTransformData As Object
        Dim cnt As Integer
        Dim strName As String
        Dim rootName As String
        Dim i As Integer
        Dim sx As Double
        Dim ss As Double
        Dim Etrans As Double
        Dim retDoc(2) As Object

        swMathUtility = swapp.GetMathUtility
        swMathTransform = swMathUtility.CreateTransform(Nothing)

        strName = swComp.Name2


        swMathTransform = swComp.Transform2
        varTransformData = swMathTransform.ArrayData

        cnt = varTransformData.length
        For i = 0 To cnt - 1
            ss = varTransformData(i)
            strX = strX & vbTab & marume(ss, 5).ToString
        Next

        retDoc = SetMatrixVec(oPointX, oPointY, oPointZ, varTransformData)

        Return retDoc
    End Function
    ''' <summary>
    ''' Walks up the parent chain like GetParentBox, but applies the inverse of each parent's
    ''' transform. oPoint must be indexable with at least three entries.
    ''' </summary>
    Private Function GetParentPoint(ByVal swapp As SldWorks, ByVal swComp As Component2, ByVal oPoint As Object, _
                        ByRef strX As String) As Object
        Dim pComp, rComp As Component2

        Dim swMathUtility As MathUtility
        Dim swMathTransform As MathTransform
        Dim varTransformData As Object
        Dim cnt As Integer
        Dim strName As String
        Dim rootName As String
        Dim i As Integer
        Dim sx As Double
        Dim ss As Double
        Dim Etrans As Double


        swMathUtility = swapp.GetMathUtility
        swMathTransform = swMathUtility.CreateTransform(Nothing)
        Dim retValue As Object = Nothing

        '' 親が無い

        If swComp.GetParent Is Nothing Then
            retValue = oPoint
            GoTo Finish
        End If

        pComp = swComp.GetParent
        strName = pComp.Name2

        swMathTransform = pComp.Transform2
        ' Inverse gives the opposite mapping of the parent's transform; the inverted values are
        ' the ones appended to strX.
        swMathTransform = swMathTransform.Inverse

        varTransformData = swMathTransform.ArrayData

        cnt = varTransformData.length
        For i = 0 To cnt - 1
            ss = varTransformData(i)
            strX = strX & vbTab & marume(ss, 5).ToString
        Next

        Dim poDoc As Object

        ' The new point is passed to the next level, so one inverse is applied per ancestor before
        ' the root is reached.
        poDoc = SetMatrixPoint(oPoint(0), oPoint(1), oPoint(2), varTransformData)

        retValue = GetParentPoint(swapp, pComp, poDoc, strX)
Finish:
        GetParentPoint = retValue
    End Function

    ''' <summary>
    ''' アセンブリ内のツールであるParto を獲得       2011/06　
    ''' </summary>
    ''' <param name="oComps"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetToolBolt(ByVal oComps As Object) As Object()

        Dim vRet As Object() = Nothing
        Dim i, cnt As Integer
        Dim pComp As Component2
        Dim strFile As String
        Dim pDoc As PartDoc
        Dim strDim As String
        Dim strName, strConfig, strpath As String
        Dim kk As Integer
        Dim j As Integer

        ' Returns Nothing when the component collection is Nothing or when no component is
        ' classified as a tool part.
        If oComps Is Nothing Then GoTo getExit
        j = 0
        cnt = oComps.length
        For i = 0 To cnt - 1
            pComp = oComps(i)
            strName = pComp.Name2
            strConfig = pComp.ReferencedConfiguration
            strpath = pComp.GetPathName()
            kk = CkToolPart(strpath)
            ' CkToolPart codes 1 and 2 both count as tool parts. Components are kept in collection
            ' order, growing vRet by one slot each time.
            If kk = 1 Or kk = 2 Then
                ReDim Preserve vRet(j)
                vRet(j) = pComp
                j = j + 1
            End If
        Next

getExit:
        Return vRet
    End Function

    ''' <summary>
    ''' アセンブリ内のツールでない部品を戻す      　2011/06
    ''' </summary>
    ''' <param name="oComps"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNotTool(ByVal oComps As Object) As Object()

        Dim vRet As Object() = Nothing
        Dim i, cnt As Integer
        Dim pComp As Component2
        Dim strFile As String
        Dim pDoc As PartDoc
        Dim strDim As String
        Dim strName, strConfig, strpath As String
        Dim kk As Integer
        Dim j As Integer

        If oComps Is Nothing Then GoTo getExit
        j = 0
        cnt = oComps.length
        For i = 0 To cnt - 1
            pComp = oComps(i)
            strName = pComp.Name2
            strConfig = pComp.ReferencedConfiguration
            strpath = pComp.GetPathName()
            kk = CkToolPart(strpath)
            ' Code 0 marks a non-tool part. CktoDoComp must also return True, whereas GetToolBolt
            ' leaves that test to its callers.
            If kk = 0 Then
                If CktoDoComp(pComp) = True Then
                    ReDim Preserve vRet(j)
                    vRet(j) = pComp
                    j = j + 1
                End If
            End If
        Next

getExit:
        Return vRet
    End Function
    ''' <summary>
    ''' ＪＩＳ等サイズリストをＬｉｓｔＶｉｅｗにセット
    ''' </summary>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Private Sub SetListViewBolt(ByVal data As String())

        Dim Value As Boolean
        ' ListView.Clear removes the columns as well as the items, so the header set is rebuilt on
        ' every call.
        ListView1.Clear()            '表示クリア

        ' ヘッダカラムのセットアップ
        ' コラムの幅と位置

        ListView1.Columns.Add("No", 40, HorizontalAlignment.Right)
        ListView1.Columns.Add("名前", 345, HorizontalAlignment.Left)
        ListView1.Columns.Add("規格", 60, HorizontalAlignment.Center)
        ListView1.Columns.Add("ボルトサイズ", 90, HorizontalAlignment.Left)

        ListView1.MultiSelect = True '複数行の同時選択を可
        ListView1.GridLines = True     ' 罫線を可
        ListView1.Sorting = SortOrder.None
        ListView1.View = View.Details        ' 表示形式を”詳細”に
        ListView1.FullRowSelect = True
        ' A Nothing data array leaves the view with headers only, which is how an empty result is
        ' shown.
        If data Is Nothing Then GoTo dataExit
        Dim dataMax As Integer, buf As String
        Dim rIth As Integer
        Dim bufa(), name, count As String
        Dim i As Integer


        dataMax = data.Length                ' Listデータ数
        ' ListViewへデータを入れる
        For i = 0 To dataMax - 1
            buf = data(i)
            ' Each row must have at least three tab-separated fields (name, standard, size); fewer
            ' would make bufa(2) fail.
            bufa = Split(buf, vbTab)
            name = bufa(0)
            count = bufa(1)
            ' Items are added in order from index 0, so Items(i) is the row just added, numbered i
            ' + 1.
            ListView1.Items.Add((i + 1).ToString)
            ListView1.Items(i).SubItems.Add(bufa(0))
            ListView1.Items(i).SubItems.Add(bufa(1))
            ListView1.Items(i).SubItems.Add(bufa(2))
        Next

dataExit:

    End Sub
    ''' <summary>
    ''' Adds each component to the model selection. Because Select3 is called with append True,
    ''' earlier selections are kept; callers clear the selection first.
    ''' </summary>
    Private Sub SetHilightBolt(ByVal oDoc As ModelDoc2, ByVal oComps As Object())
        '' bolt,nut,washerをハイライト
        Dim selMgr As SelectionMgr
        Dim selData As SelectData

        selMgr = oDoc.SelectionManager
        selData = selMgr.CreateSelectData
        Dim icnt, i As Integer
        Dim swComp As Component2
        Dim boolstatus As Boolean
        If oComps IsNot Nothing Then
            icnt = oComps.Length
            For i = 0 To icnt - 1
                swComp = oComps(i)
                ' The result of Select3 is not checked, so a component that fails to select is
                ' passed over without notice.
                boolstatus = swComp.Select3(True, selData)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds each hole wizard feature to the selection in append mode, using mark -1, the same way
    ''' SetHilightBolt does for components.
    ''' </summary>
    Private Sub SetHilightWizH(ByVal oDoc As ModelDoc2, ByVal oFeats As Object())
        '' WizHoleをハイライト
        Dim selMgr As SelectionMgr
        Dim selData As SelectData

        selMgr = oDoc.SelectionManager
        selData = selMgr.CreateSelectData
        Dim icnt, i As Integer
        Dim swFeat As Feature
        Dim boolstatus As Boolean
        If oFeats IsNot Nothing Then
            icnt = oFeats.Length
            For i = 0 To icnt - 1
                swFeat = oFeats(i)
                boolstatus = swFeat.Select2(True, -1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Shows hole rows with five columns, where the first field is a group number that is turned
    ''' into "group-sequence" labels.
    ''' </summary>
    Private Sub SetListViewHoleWiz(ByVal data As String())

        Dim Value As Boolean
        ListView1.Clear()            '表示クリア

        ' ヘッダカラムのセットアップ
        ' コラムの幅と位置

        ListView1.Columns.Add("No", 40, HorizontalAlignment.Right)
        ListView1.Columns.Add("構成部品名前", 250, HorizontalAlignment.Left)
        ListView1.Columns.Add("穴ｳｨｻﾞｰﾄﾞ", 120, HorizontalAlignment.Left)
        ListView1.Columns.Add("規格", 55, HorizontalAlignment.Center)
        ListView1.Columns.Add("穴サイズ", 80, HorizontalAlignment.Left)

        ListView1.MultiSelect = True '複数行の同時選択を可
        ListView1.GridLines = True     ' 罫線を可
        ListView1.Sorting = SortOrder.None
        ListView1.View = View.Details        ' 表示形式を”詳細”に
        ListView1.FullRowSelect = True
        If data Is Nothing Then GoTo dataExit
        Dim dataMax As Integer, buf As String
        Dim rIth As Integer
        Dim bufa(), name, count As String
        Dim i As Integer
        Dim bufb(), behind, nmbr As String
        Dim strname, oldname As String
        Dim cnt As Integer


        dataMax = data.Length                ' Listデータ数
        ' ListViewへデータを入れる
        For i = 0 To dataMax - 1
            buf = data(i)
            bufa = Split(buf, vbTab)
            name = bufa(0)
            count = bufa(1)
            ''' 名前,数
            If i = 0 Then
                ' The sequence counts consecutive rows with the same group field. For example,
                ' groups 0,0,1,1,1 become 0-1, 0-2, 1-1, 1-2, 1-3.
                cnt = 1
            Else
                ' Only the previous row is compared, so the count restarts whenever the group
                ' value changes, relying on rows of one group being adjacent as Button3 builds
                ' them.
                bufb = Split(data(i - 1), vbTab)
                If bufb(0) = bufa(0) Then
                    cnt = cnt + 1
                Else
                    cnt = 1
                End If
            End If
            ' The number passed to Add is replaced at once by the group label. Fields 1 to 4 must
            ' exist, so each hole description must supply three tab-separated parts after the
            ' name.
            ListView1.Items.Add((i + 1).ToString).Text = bufa(0) & "-" & cnt.ToString
            ListView1.Items(i).SubItems.Add(bufa(1))
            ListView1.Items(i).SubItems.Add(bufa(2))
            ListView1.Items(i).SubItems.Add(bufa(3))
            ListView1.Items(i).SubItems.Add(bufa(4))
        Next

dataExit:

    End Sub
    ''' <summary>
    ''' Shows the unmatched bolts from Button4, using the same three-field rows as SetListViewBolt.
    ''' </summary>
    Private Sub SetListViewPosi(ByVal data As String())

        Dim Value As Boolean
        ListView1.Clear()            '表示クリア

        ' ヘッダカラムのセットアップ
        ' コラムの幅と位置

        ListView1.Columns.Add("No", 40, HorizontalAlignment.Right)
        ListView1.Columns.Add("名前", 390, HorizontalAlignment.Left)
        ListView1.Columns.Add("規格", 55, HorizontalAlignment.Center)
        ListView1.Columns.Add("サイズ", 90, HorizontalAlignment.Left)

        ListView1.MultiSelect = True '複数行の同時選択を可
        ListView1.GridLines = True     ' 罫線を可
        ListView1.Sorting = SortOrder.None
        ListView1.View = View.Details        ' 表示形式を”詳細”に
        ListView1.FullRowSelect = True
        ' When every bolt matched, data is Nothing and only the rebuilt headers remain.
        If data Is Nothing Then GoTo dataExit
        Dim dataMax As Integer, buf As String

        Dim bufa(), name, count As String
        Dim i As Integer


        dataMax = data.Length                ' Listデータ数
        ' ListViewへデータを入れる
        For i = 0 To dataMax - 1
            buf = data(i)
            bufa = Split(buf, vbTab)
            name = bufa(0)
            count = bufa(1)
            ListView1.Items.Add((i + 1).ToString)
            ListView1.Items(i).SubItems.Add(bufa(0))
            ListView1.Items(i).SubItems.Add(bufa(1))
            ListView1.Items(i).SubItems.Add(bufa(2))
        Next

dataExit:

    End Sub
End Class

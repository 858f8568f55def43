Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module Module1

    ''' <summary>
    ''' Shared handle to SolidWorks for every function below that reaches the application. It must
    ''' be set before any of them runs, either by Main here or directly by the tests.
    ''' </summary>
    Public swApplication As SldWorks

    Sub Main()
        ' CreateObject binds by ProgId, so whichever class is registered as SldWorks.Application
        ' is used. Application.Run then blocks until Form_BoltCk closes, so Main ends with the
        ' form.
        swApplication = CreateObject("SldWorks.Application")
        Application.Run(New Form_BoltCk)
    End Sub

    ''' <summary>
    ''' 開いているドキュメントのツールボックス種別 (0:ツールでない 1:ツール 2:コピーしたツール -1:無し)
    ''' </summary>
    Public Function CkToolPart(ByVal strpath As String) As Integer
        Dim oDoc As ModelDoc2

        ' The look-up is by the path of a document that is already open, and nothing is opened
        ' here. A path that is not open gives -1 rather than a Toolbox type.
        oDoc = swApplication.GetOpenDocumentByName(strpath)
        If oDoc Is Nothing Then Return -1
        Return oDoc.Extension.ToolboxPartType
    End Function

    ''' <summary>
    ''' 抑制されていない部品の構成部品なら True
    ''' </summary>
    Public Function CktoDoComp(ByVal pComp As Component2) As Boolean
        Dim oDoc As ModelDoc2

        ' Suppressed components are rejected before GetModelDoc is called, and a component with no
        ' model document gives False. Assemblies and any other document type also give False.
        If pComp.IsSuppressed Then Return False
        oDoc = pComp.GetModelDoc
        If oDoc Is Nothing Then Return False
        Return oDoc.GetType = swDocumentTypes_e.swDocPART
    End Function

    ''' <summary>
    ''' 名前から規格 (JIS, ISO) を獲得
    ''' </summary>
    Public Function GetBtype(ByVal strDocName As String) As String
        ' Both checks ignore case, and JIS is tested first. A name holding both, such as
        ' ISO_JIS_Bolt-1, is reported as JIS, and a name with neither gives an empty string.
        If strDocName.IndexOf("JIS", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "JIS"
        If strDocName.IndexOf("ISO", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "ISO"
        Return ""
    End Function

    ''' <summary>
    ''' コンフィギュレーション名から M サイズを獲得 (例 M10, M2.5)
    ''' </summary>
    Public Function GetMSize(ByVal strSize As String) As String
        ' Takes the first capital M followed by a digit, then any digits or dots. JIS B 1180 - M10
        ' x 30-N gives M10 because the space stops the match, ISO 4017 - M2.5x8 gives M2.5 because
        ' x stops it, and no match gives an empty string.
        Return System.Text.RegularExpressions.Regex.Match(strSize, "M[0-9][0-9.]*").Value
    End Function

    ''' <summary>
    ''' 部品にねじ山 (CosmeticThread) がある？
    ''' </summary>
    Public Function IsCosmeticThread(ByVal pDoc As PartDoc) As Boolean
        Dim swFeat, swSubFeat As Feature

        ' Walks the top-level features and one level of their sub-features, stopping at the first
        ' CosmeticThread. Deeper levels are not visited.
        swFeat = pDoc.FirstFeature
        Do While swFeat IsNot Nothing
            If swFeat.GetTypeName2 = "CosmeticThread" Then Return True
            swSubFeat = swFeat.GetFirstSubFeature
            Do While swSubFeat IsNot Nothing
                If swSubFeat.GetTypeName2 = "CosmeticThread" Then Return True
                swSubFeat = swSubFeat.GetNextSubFeature
            Loop
            swFeat = swFeat.GetNextFeature
        Loop
        Return False
    End Function

    ''' <summary>
    ''' 構成部品のホールウィザードを獲得
    ''' </summary>
    Public Function GetHoleWiz(ByVal pComp As Component2, ByRef dimAry() As String, ByRef oFeats() As Object) As Integer
        Return GetWizFeats(pComp.FirstFeature, dimAry, oFeats)
    End Function

    ''' <summary>
    ''' アセンブリ自体のホールウィザードを獲得
    ''' </summary>
    Public Function GetAssyHoleWiz(ByVal aModSw As ModelDoc2, ByRef dimAry() As String, ByRef oWiz() As Object) As Integer
        Return GetWizFeats(aModSw.FirstFeature, dimAry, oWiz)
    End Function

    Private Function GetWizFeats(ByVal swFeat As Feature, ByRef dimAry() As String, ByRef oFeats() As Object) As Integer
        Dim cnt As Integer = 0

        ' Only the top-level chain is scanned. The arrays grow one slot per hole, so the first
        ' hole cuts them to one element whatever their size on entry. With no hole they stay
        ' exactly as passed in, so callers must go by the returned count, not the array length.
        Do While swFeat IsNot Nothing
            If swFeat.GetTypeName2 = "HoleWzd" Then
                ReDim Preserve dimAry(cnt), oFeats(cnt)
                dimAry(cnt) = GetWizName(swFeat)
                oFeats(cnt) = swFeat
                cnt = cnt + 1
            End If
            swFeat = swFeat.GetNextFeature
        Loop
        Return cnt
    End Function

    ' 名前, 規格, サイズ
    Private Function GetWizName(ByVal swFeat As Feature) As String
        Dim swWizHole As WizardHoleFeatureData2

        ' The definition is read as WizardHoleFeatureData2, which holds because GetWizFeats passes
        ' only HoleWzd features. The result is a tab-separated name, standard and size.
        swWizHole = swFeat.GetDefinition
        Return swFeat.Name & vbTab & swWizHole.Standard & vbTab & swWizHole.FastenerSize
    End Function

    ''' <summary>
    ''' アセンブリ自体のホールウィザードの点と方向
    ''' </summary>
    Public Function GetAssyHWizPoint(ByVal swapp As SldWorks, ByVal aModSw As ModelDoc2, _
                                     ByRef dimAry() As String, ByRef oPoins(,) As Object) As Integer
        Return GetWizPoints(aModSw.FirstFeature, dimAry, oPoins)
    End Function

    ''' <summary>
    ''' 構成部品のホールウィザードの点と方向 (部品座標)
    ''' </summary>
    Public Function GetHWizPoint(ByVal swapp As SldWorks, ByVal pComp As Component2, _
                                 ByRef dimAry() As String, ByRef oPoins(,) As Object) As Integer
        Return GetWizPoints(pComp.FirstFeature, dimAry, oPoins)
    End Function

    ' oPoins: rows 0-2 the point, rows 3-5 the hole's direction, one column a sketch point
    Private Function GetWizPoints(ByVal swFeat As Feature, ByRef dimAry() As String, ByRef oPoins(,) As Object) As Integer
        Dim swSubFeat As Feature
        Dim swSketch As Sketch
        Dim swPoint As SketchPoint
        Dim varTransformData, oPoint, oVec As Object
        Dim strWiz() As String = Nothing
        Dim oFeats() As Object = Nothing
        Dim cnt, n, k, i As Integer

        cnt = GetWizFeats(swFeat, strWiz, oFeats)
        n = 0
        For k = 0 To cnt - 1
            '' 配置スケッチ
            swSubFeat = oFeats(k).GetFirstSubFeature
            swSketch = swSubFeat.GetSpecificFeature2
            ' ModelToSketchTransform maps model to sketch, so its inverse carries sketch points
            ' back into the coordinates of the document owning the hole; for a component these are
            ' part coordinates.
            varTransformData = swSketch.ModelToSketchTransform.Inverse.ArrayData
            ' The hole direction is the sketch's z-axis (0, 0, 1) under the inverse's rotation
            ' only, so it stays a direction.
            oVec = SetMatrixVec(0, 0, 1, varTransformData)
            For Each swPoint In swSketch.GetSketchPoints2
                oPoint = SetMatrixPoint(swPoint.X, swPoint.Y, swPoint.Z, varTransformData)
                ' Only the last dimension can be preserved, hence six fixed rows and one column
                ' added per point.
                ReDim Preserve dimAry(n), oPoins(5, n)
                For i = 0 To 2
                    oPoins(i, n) = oPoint(i)
                    oPoins(i + 3, n) = oVec(i)
                Next
                ' Every point of a hole repeats that hole's name line. A hole placed at two points
                ' therefore gives two columns and two equal dimAry entries.
                dimAry(n) = strWiz(k)
                n = n + 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' 四捨五入 (iKeta 桁)
    ''' </summary>
    Public Function marume(ByVal dValue As Double, ByVal iKeta As Integer) As Double
        ' AwayFromZero rounds 2.5 to 3 instead of banker's 2. Called with 5 digits, it also serves
        ' as the zero tolerance: any magnitude under 0.000005 becomes 0.
        Return Math.Round(dValue, iKeta, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' oBox の 2 点 (0-2, 3-5) に Transform をかける。6 以降はそのまま
    ''' </summary>
    Public Function SetMatrix(ByVal oBox As Object, ByVal varTransformData As Object) As Object
        Dim cnt, i As Integer
        Dim oPoint As Object
        Dim retBox() As Object

        ' oBox needs at least six elements. All of them are copied first, so anything after index
        ' 5 passes through unchanged.
        cnt = oBox.Length
        ReDim retBox(cnt - 1)
        For i = 0 To cnt - 1
            retBox(i) = oBox(i)
        Next
        ' Runs for i = 0 and i = 3, transforming both triples as points with translation. With the
        ' test transform, {0, 0, 0, 1, 2, 0, 1} becomes {1, 2, 3, -3, 4, 3, 1}.
        For i = 0 To 3 Step 3
            oPoint = SetMatrixPoint(oBox(i), oBox(i + 1), oBox(i + 2), varTransformData)
            retBox(i) = oPoint(0)
            retBox(i + 1) = oPoint(1)
            retBox(i + 2) = oPoint(2)
        Next
        Return retBox
    End Function

    ''' <summary>
    ''' 点に Transform をかける (回転, 拡大, 移動)
    ''' </summary>
    Public Function SetMatrixPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                                   ByVal varTransformData As Object) As Object
        Dim oVec As Object
        Dim ss As Double

        ' Applies rotation, then the scale in element 12, then the translation in 9-11. With
        ' rotation (0,1,0, -1,0,0, 0,0,1), scale 2 and translation (1,2,3), point (1,2,0) rotates
        ' to (-2,1,0), scales to (-4,2,0) and moves to (-3,4,3).
        oVec = SetMatrixVec(x, y, z, varTransformData)
        ss = varTransformData(12)
        Return New Object() {ss * oVec(0) + varTransformData(9), ss * oVec(1) + varTransformData(10), _
                             ss * oVec(2) + varTransformData(11)}
    End Function

    ''' <summary>
    ''' 方向に Transform の回転だけをかける
    ''' </summary>
    Public Function SetMatrixVec(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                                 ByVal varTransformData As Object) As Object
        Dim retVec(2) As Object
        Dim i As Integer

        For i = 0 To 2
            ' Elements 0-2, 3-5 and 6-8 are rows weighted by x, y and z. With the rotation above,
            ' (1, 2, 0) gives 1*(0,1,0) + 2*(-1,0,0) = (-2, 1, 0).
            retVec(i) = x * varTransformData(i) + y * varTransformData(3 + i) + z * varTransformData(6 + i)
        Next
        Return retVec
    End Function

    ''' <summary>
    ''' 部品ボックスの中心 (x, y, z, 1)。原点なら軸が無いので Nothing
    ''' </summary>
    Public Function GetBoltVec(ByVal pDoc As PartDoc) As Object
        Dim oBox As Object
        Dim cx, cy, cz As Double

        oBox = pDoc.GetPartBox(True)
        cx = (oBox(0) + oBox(3)) / 2
        cy = (oBox(1) + oBox(4)) / 2
        cz = (oBox(2) + oBox(5)) / 2
        ' Each midpoint of the two box corners is the centre. A centre that rounds to zero on all
        ' three axes gives Nothing; otherwise the trailing 1.0 makes a homogeneous point.
        If marume(cx, 5) = 0 And marume(cy, 5) = 0 And marume(cz, 5) = 0 Then Return Nothing
        Return New Object() {cx, cy, cz, 1.0}
    End Function

    ''' <summary>
    ''' ボルト軸 (oBox 0-2 から 3-5) と平行なネジ穴の番号
    ''' </summary>
    Public Function CkBoxVect(ByVal oBox As Object, ByVal oWizX() As Object, ByVal oWizY() As Object, ByVal oWizZ() As Object, _
                              ByVal oVecX() As Object, ByVal oVecY() As Object, ByVal oVecZ() As Object) As Integer()
        Dim vRet() As Integer = Nothing
        Dim bx, by, bz, bLen, vLen As Double
        Dim i, cnt As Integer

        bx = oBox(3) - oBox(0)
        by = oBox(4) - oBox(1)
        bz = oBox(5) - oBox(2)
        bLen = Math.Sqrt(bx * bx + by * by + bz * bz)
        cnt = 0
        For i = 0 To oVecX.Length - 1
            ' Cross length over both lengths is the sine of the angle, so opposite directions also
            ' count as parallel. Against axis (0, 0, 1), the directions (0, 0, 2) and (0, 0, -1)
            ' are kept, while (1, 0, 0) with sine 1 and (0, 0.001, 1) with sine about 0.001 are
            ' dropped. A zero-length vector gives 0/0 = NaN, which is never kept. No match returns
            ' Nothing.
            vLen = Math.Sqrt(oVecX(i) * oVecX(i) + oVecY(i) * oVecY(i) + oVecZ(i) * oVecZ(i))
            '' 単位ベクトルの外積がゼロなら平行
            If marume(GetCrossLen(bx, by, bz, oVecX(i), oVecY(i), oVecZ(i)) / (bLen * vLen), 5) = 0 Then
                ReDim Preserve vRet(cnt)
                vRet(cnt) = i
                cnt = cnt + 1
            End If
        Next
        Return vRet
    End Function

    ''' <summary>
    ''' 点がボルト軸の線上にあれば 1、なければ 0
    ''' </summary>
    Public Function CkLength(ByVal oBox As Object, ByVal x As Object, ByVal y As Object, ByVal z As Object) As Integer
        Dim bx, by, bz As Double

        ' Distance from the point to the unbounded line through the first corner along the axis is
        ' |(p - p0) x b| / |b|. For a box from (1, 1, 1) to (1, 1, 2), the point (1, 1, -4) is on
        ' the line and gives 1, while (1.001, 1, 1) is 0.001 away and gives 0.
        bx = oBox(3) - oBox(0)
        by = oBox(4) - oBox(1)
        bz = oBox(5) - oBox(2)
        '' 軸からの距離
        If marume(GetCrossLen(x - oBox(0), y - oBox(1), z - oBox(2), bx, by, bz) / _
                  Math.Sqrt(bx * bx + by * by + bz * bz), 5) = 0 Then Return 1
        Return 0
    End Function

    ' 外積の長さ
    Private Function GetCrossLen(ByVal ax As Double, ByVal ay As Double, ByVal az As Double, _
                                 ByVal bx As Double, ByVal by As Double, ByVal bz As Double) As Double
        ' This equals |a| |b| times the sine of the angle between a and b. The parallel and
        ' distance tests divide those lengths back out.
        Return Math.Sqrt((ay * bz - az * by) ^ 2 + (az * bx - ax * bz) ^ 2 + (ax * by - ay * bx) ^ 2)
    End Function

End Module

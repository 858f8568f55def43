' Stand-in for the SolidWorks API (SolidWorks.Interop.sldworks): SolidWorks is a CAD host and is
' not rebuilt. Only the members that NorteTro calls; the documents come from the model file that
' SW_STUB_MODEL names (format in README.md). A selection is shown as a line "selected: <name>".
Namespace SolidWorks.Interop.sldworks

    <ProgId("SldWorks.Application")>
    Public Class SldWorks
        Private oDocs As New List(Of ModelDoc2)
        Friend oSelMgr As New SelectionMgr

        ''' <summary>
        ''' Documents are read from the file named by SW_STUB_MODEL instead of from a running
        ''' SolidWorks. With the variable unset none are loaded, so ActiveDoc and every name look-up
        ''' give Nothing.
        ''' </summary>
        Public Sub New()
            Dim strFile As String = Environment.GetEnvironmentVariable("SW_STUB_MODEL")
            If strFile <> "" Then LoadModel(strFile)
        End Sub

        ' The first document of the model file
        Public ReadOnly Property ActiveDoc As Object
            Get
                If oDocs.Count = 0 Then Return Nothing
                Return oDocs(0)
            End Get
        End Property

        Public Function GetMathUtility() As Object
            Return New MathUtility
        End Function

        Public Function GetOpenDocumentByName(ByVal DocumentName As String) As Object
            Return oDocs.Find(Function(oDoc) String.Equals(oDoc.strPath, DocumentName, StringComparison.OrdinalIgnoreCase))
        End Function

        ' One item a line, fields split by "|"
        Private Sub LoadModel(ByVal strFile As String)
            Dim oDoc As ModelDoc2 = Nothing
            Dim oFeat As Feature = Nothing
            Dim oSketch As Sketch
            Dim strAry() As String
            Dim vPoint() As Double

            For Each strLine As String In File.ReadAllLines(strFile)
                If strLine.Trim = "" Or strLine.StartsWith("#") Then Continue For
                strAry = strLine.Split("|"c)
                Select Case strAry(0)
                    Case "doc"
                        If strAry(2) = "assembly" Then
                            oDoc = New AssemblyDoc(Me, strAry(1))
                        Else
                            oDoc = New PartDoc(Me, strAry(1), ToNumbers(strAry(4)))
                            oDoc.Extension.ToolboxPartType = CInt(strAry(3))
                        End If
                        oDocs.Add(oDoc)
                    Case "feature"
                        oFeat = New Feature(Me, strAry(1), strAry(2))
                        AddLast(oDoc.oFirstFeat, oFeat)
                    Case "sub"
                        AddLast(oFeat.oFirstSub, New Feature(Me, strAry(1), strAry(2)))
                    Case "hole"
                        oFeat = New Feature(Me, strAry(1), "HoleWzd")
                        oFeat.oDefinition = New WizardHoleFeatureData2 With {.Standard = strAry(2), .FastenerSize = strAry(3)}
                        oSketch = New Sketch With {.ModelToSketchTransform = New MathTransform(ToNumbers(strAry(4)))}
                        For Each strPoint As String In strAry(5).Split(";"c)
                            vPoint = ToNumbers(strPoint)
                            oSketch.oPoints.Add(New SketchPoint With {.X = vPoint(0), .Y = vPoint(1), .Z = vPoint(2)})
                        Next
                        ' The placement sketch is the first sub-feature
                        oFeat.oFirstSub = New Feature(Me, strAry(1) & "-Sketch", "ProfileFeature") With {.oSpecific = oSketch}
                        AddLast(oDoc.oFirstFeat, oFeat)
                    Case "component"
                        CType(oDoc, AssemblyDoc).oComps.Add(New Component2(oDoc, strAry(2), strAry(5) = "1") With {
                            .Name2 = strAry(1), .ReferencedConfiguration = strAry(3),
                            .Transform2 = New MathTransform(ToNumbers(strAry(4)))})
                End Select
            Next
        End Sub

        Private Shared Function ToNumbers(ByVal strNums As String) As Double()
            Return Array.ConvertAll(strNums.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries),
                                    Function(strNum) Double.Parse(strNum, CultureInfo.InvariantCulture))
        End Function

        Private Shared Sub AddLast(ByRef oFirst As Feature, ByVal oFeat As Feature)
            Dim oLast As Feature = oFirst
            If oLast Is Nothing Then
                oFirst = oFeat
                Exit Sub
            End If
            Do While oLast.oNext IsNot Nothing
                oLast = oLast.oNext
            Loop
            oLast.oNext = oFeat
        End Sub
    End Class

    Public Class ModelDoc2
        Friend oApp As SldWorks
        Friend strPath As String
        Friend oFirstFeat As Feature
        Private iType As Integer
        Private oExtension As New ModelDocExtension

        Friend Sub New(ByVal app As SldWorks, ByVal path As String, ByVal docType As Integer)
            oApp = app
            strPath = path
            iType = docType
        End Sub

        ' The document type as a swDocumentTypes_e value
        Public Shadows Function [GetType]() As Integer
            Return iType
        End Function

        Public Sub ClearSelection2(ByVal All As Boolean)
            oApp.oSelMgr.oSelected.Clear()
        End Sub

        Public Function GetPathName() As String
            Return strPath
        End Function

        Public ReadOnly Property SelectionManager As Object
            Get
                Return oApp.oSelMgr
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return oExtension
            End Get
        End Property

        Public Function FirstFeature() As Object
            Return oFirstFeat
        End Function
    End Class

    Public Class AssemblyDoc
        Inherits ModelDoc2
        Friend oComps As New List(Of Component2)

        Friend Sub New(ByVal app As SldWorks, ByVal path As String)
            MyBase.New(app, path, swDocumentTypes_e.swDocASSEMBLY)
        End Sub

        ' Every level when ToplevelOnly is False
        Public Function GetComponents(ByVal ToplevelOnly As Boolean) As Object
            Return oComps.FindAll(Function(pComp) Not ToplevelOnly Or Not pComp.Name2.Contains("/")).ToArray
        End Function
    End Class

    Public Class PartDoc
        Inherits ModelDoc2
        Private oBox() As Double

        Friend Sub New(ByVal app As SldWorks, ByVal path As String, ByVal box() As Double)
            MyBase.New(app, path, swDocumentTypes_e.swDocPART)
            oBox = box
        End Sub

        ' xmin, ymin, zmin, xmax, ymax, zmax
        Public Function GetPartBox(ByVal Accurate As Boolean) As Object
            ' Accurate is ignored, and the box stored from the model file is returned either way.
            ' SolidWorks instead computes a tighter box when Accurate is True.
            Return oBox.Clone
        End Function
    End Class

    Public Class ModelDocExtension
        ' 0 not a Toolbox part, 1 Toolbox part, 2 copied Toolbox part
        Public Property ToolboxPartType As Integer
    End Class

    Public Class Component2
        Private oAssy As AssemblyDoc
        Private strPath As String
        Private bSuppressed As Boolean

        Friend Sub New(ByVal assy As AssemblyDoc, ByVal path As String, ByVal suppressed As Boolean)
            oAssy = assy
            strPath = path
            bSuppressed = suppressed
        End Sub

        Public Property Name2 As String
        Public Property ReferencedConfiguration As String
        ' From the component to the top assembly
        Public Property Transform2 As MathTransform

        Public Function GetPathName() As String
            Return strPath
        End Function

        Public Function GetModelDoc() As Object
            If bSuppressed Then Return Nothing
            Return oAssy.oApp.GetOpenDocumentByName(strPath)
        End Function

        ' The component whose name is this one's before the last "/"
        Public Function GetParent() As Component2
            Dim k As Integer = Name2.LastIndexOf("/"c)
            If k < 0 Then Return Nothing
            Return oAssy.oComps.Find(Function(pComp) pComp.Name2 = Name2.Substring(0, k))
        End Function

        Public Function IsSuppressed() As Boolean
            Return bSuppressed
        End Function

        Public Function FirstFeature() As Feature
            Dim oDoc As ModelDoc2 = GetModelDoc()
            If oDoc Is Nothing Then Return Nothing
            Return oDoc.FirstFeature
        End Function

        Public Function Select3(ByVal Append As Boolean, ByVal Data As SelectData) As Boolean
            Return oAssy.oApp.oSelMgr.AddSelection(Append, Me, Name2)
        End Function
    End Class

    Public Class Feature
        Friend oNext, oFirstSub As Feature
        Friend oDefinition, oSpecific As Object
        Private oApp As SldWorks
        Private strType As String

        Friend Sub New(ByVal app As SldWorks, ByVal featName As String, ByVal typeName As String)
            oApp = app
            Name = featName
            strType = typeName
        End Sub

        Public Property Name As String

        Public Function GetTypeName2() As String
            Return strType
        End Function

        Public Function GetNextFeature() As Object
            Return oNext
        End Function

        Public Function GetFirstSubFeature() As Object
            Return oFirstSub
        End Function

        Public Function GetNextSubFeature() As Object
            Return oNext
        End Function

        ' The Sketch of a ProfileFeature
        Public Function GetSpecificFeature2() As Object
            Return oSpecific
        End Function

        ' The WizardHoleFeatureData2 of a HoleWzd feature
        Public Function GetDefinition() As Object
            Return oDefinition
        End Function

        Public Function Select2(ByVal Append As Boolean, ByVal Mark As Integer) As Boolean
            Return oApp.oSelMgr.AddSelection(Append, Me, Name)
        End Function
    End Class

    Public Class WizardHoleFeatureData2
        Public Property Standard As String
        Public Property FastenerSize As String
    End Class

    Public Class Sketch
        Friend oPoints As New List(Of SketchPoint)

        Public Property ModelToSketchTransform As MathTransform

        Public Function GetSketchPoints2() As Object
            Return oPoints.ToArray
        End Function
    End Class

    Public Class SketchPoint
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    Public Class MathUtility
        ' The identity when ArrayData is Nothing
        Public Function CreateTransform(ByVal ArrayData As Object) As Object
            If ArrayData Is Nothing Then ArrayData = New Double() {1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0}
            Return New MathTransform(CType(ArrayData, Double()).Clone)
        End Function
    End Class

    ' 16 doubles: rotation 0-8, translation 9-11, scale 12;
    ' x' = scale * (x * a0 + y * a3 + z * a6) + a9, and so on for y' and z'
    Public Class MathTransform
        Private d() As Double

        Friend Sub New(ByVal data() As Double)
            d = data
        End Sub

        Public ReadOnly Property ArrayData As Object
            Get
                Return d.Clone
            End Get
        End Property

        ' p = (1 / scale) * (p' - t) * R^-1
        Public Function Inverse() As Object
            Dim r(15) As Double
            Dim det As Double
            Dim i As Integer

            det = d(0) * (d(4) * d(8) - d(5) * d(7)) - d(1) * (d(3) * d(8) - d(5) * d(6)) + d(2) * (d(3) * d(7) - d(4) * d(6))
            r(0) = (d(4) * d(8) - d(5) * d(7)) / det
            r(1) = (d(2) * d(7) - d(1) * d(8)) / det
            r(2) = (d(1) * d(5) - d(2) * d(4)) / det
            r(3) = (d(5) * d(6) - d(3) * d(8)) / det
            r(4) = (d(0) * d(8) - d(2) * d(6)) / det
            r(5) = (d(2) * d(3) - d(0) * d(5)) / det
            r(6) = (d(3) * d(7) - d(4) * d(6)) / det
            r(7) = (d(1) * d(6) - d(0) * d(7)) / det
            r(8) = (d(0) * d(4) - d(1) * d(3)) / det
            r(12) = 1 / d(12)
            For i = 0 To 2
                r(9 + i) = -r(12) * (d(9) * r(i) + d(10) * r(3 + i) + d(11) * r(6 + i))
            Next
            Return New MathTransform(r)
        End Function
    End Class

    Public Class SelectionMgr
        Friend oSelected As New List(Of Object)

        Public Function CreateSelectData() As Object
            Return New SelectData
        End Function

        Public Function GetSelectedObjectCount2(ByVal Mark As Integer) As Integer
            ' Mark is ignored and every selected object counts. In SolidWorks only -1 counts all
            ' marks, and any other value counts just the objects carrying that mark.
            Return oSelected.Count
        End Function

        ' Index counts from 1
        Public Function GetSelectedObject6(ByVal Index As Integer, ByVal Mark As Integer) As Object
            Return oSelected(Index - 1)
        End Function

        ''' <summary>
        ''' Select2 and Select3 both end here, so Mark and SelectData are dropped and True is
        ''' returned every time. SolidWorks keeps the mark and returns False when an entity cannot
        ''' be selected.
        ''' </summary>
        Friend Function AddSelection(ByVal Append As Boolean, ByVal oItem As Object, ByVal strName As String) As Boolean
            If Not Append Then oSelected.Clear()
            oSelected.Add(oItem)
            Console.WriteLine("selected: " & strName)
            Return True
        End Function
    End Class

    Public Class SelectData
    End Class

End Namespace

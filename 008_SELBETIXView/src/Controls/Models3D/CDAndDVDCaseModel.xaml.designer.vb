Namespace Controls.Models3D
    
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
    Partial Public Class CDAndDVDCaseModel
        Inherits System.Windows.Controls.UserControl
        Implements System.Windows.Markup.IComponentConnector
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",1)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents grid As System.Windows.Controls.Grid
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",4)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents reflectionViewPort As System.Windows.Controls.Viewport3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",5)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents ModelReflection As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",7)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents SecondActionRef As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",51)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box1 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",52)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box11 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",88)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents SpineBoxRef As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",131)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents NoActionRef As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",132)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box2 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",171)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box21 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",179)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents HNoActionRef As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",222)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FirstActionRef As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",260)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents ZAM3DViewport3D As System.Windows.Controls.Viewport3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",261)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Camera As System.Windows.Media.Media3D.PerspectiveCamera
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",267)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents camY As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",271)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents camX As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",272)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents camZ As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",279)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Scene As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",284)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Cover As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",285)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents rotY As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",286)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents rotX As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",287)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents rotZ As System.Windows.Media.Media3D.AxisAngleRotation3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",292)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents ScaleTransform As System.Windows.Media.Media3D.ScaleTransform3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",298)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents SecondActionModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",304)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box01OR19 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",306)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box01OR19GR20 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",310)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents PlaneOR31 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",312)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents PlaneOR31GR32 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",314)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents CoverBackModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",320)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents BottomCover As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",321)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents TopCover As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",322)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents VerticalCoverModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",326)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents SpineBoxModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",327)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents NoActionModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",331)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box01OR39 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",333)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Box01OR39GR40 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",337)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents PlaneOR51 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",339)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents PlaneOR51GR52 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",341)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents CoverModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",343)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents DontNow As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",344)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_7_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",351)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_8_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",358)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FrontTopCover As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",360)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FrontBottomCover As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",362)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FrontDontNow As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",363)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_11_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",370)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_12_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",377)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FrontSpine As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",379)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_13_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",386)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents GeomModel_14_1 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",393)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents FirstActionModel As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",395)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents ExtrusionOR56 As System.Windows.Media.Media3D.Model3DGroup
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",397)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents ExtrusionOR56GR57 As System.Windows.Media.Media3D.GeometryModel3D
        
        #End ExternalSource
        
        
        #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",403)
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
        Friend WithEvents Shadow As System.Windows.Controls.CheckBox
        
        #End ExternalSource
        
        Private _contentLoaded As Boolean
        
        '''<summary>
        '''InitializeComponent
        '''</summary>
        <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
            If _contentLoaded Then
                Return
            End If
            _contentLoaded = true
            Dim resourceLocater As System.Uri = New System.Uri("/Visual Cover Creator;component/controls/models3d/cdanddvdcasemodel.xaml", System.UriKind.Relative)
            
            #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",1)
            System.Windows.Application.LoadComponent(Me, resourceLocater)
            
            #End ExternalSource
        End Sub
        
        <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
            Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
        End Function
        
        <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
         System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
         System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
         System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
        Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
            If (connectionId = 1) Then
                
                #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",31)
                AddHandler CType(target,CDAndDVDCaseModel).Loaded, New System.Windows.RoutedEventHandler(AddressOf Me.UserControl_Loaded)
                
                #End ExternalSource
                Return
            End If
            If (connectionId = 2) Then
                Me.grid = CType(target,System.Windows.Controls.Grid)
                Return
            End If
            If (connectionId = 3) Then
                
                #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",4)
                Me.reflectionViewPort = CType(target,System.Windows.Controls.Viewport3D)
                
                #End ExternalSource
                
                #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",4)
                AddHandler Me.reflectionViewPort.IsVisibleChanged, New System.Windows.DependencyPropertyChangedEventHandler(AddressOf Me.reflectionViewPort_IsVisibleChanged)
                
                #End ExternalSource
                Return
            End If
            If (connectionId = 4) Then
                Me.ModelReflection = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 5) Then
                Me.SecondActionRef = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 6) Then
                Me.Box1 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 7) Then
                Me.Box11 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 8) Then
                Me.SpineBoxRef = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 9) Then
                Me.NoActionRef = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 10) Then
                Me.Box2 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 11) Then
                Me.Box21 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 12) Then
                Me.HNoActionRef = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 13) Then
                Me.FirstActionRef = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 14) Then
                Me.ZAM3DViewport3D = CType(target,System.Windows.Controls.Viewport3D)
                Return
            End If
            If (connectionId = 15) Then
                Me.Camera = CType(target,System.Windows.Media.Media3D.PerspectiveCamera)
                Return
            End If
            If (connectionId = 16) Then
                Me.camY = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 17) Then
                Me.camX = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 18) Then
                Me.camZ = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 19) Then
                Me.Scene = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 20) Then
                Me.Cover = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 21) Then
                Me.rotY = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 22) Then
                Me.rotX = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 23) Then
                Me.rotZ = CType(target,System.Windows.Media.Media3D.AxisAngleRotation3D)
                Return
            End If
            If (connectionId = 24) Then
                Me.ScaleTransform = CType(target,System.Windows.Media.Media3D.ScaleTransform3D)
                Return
            End If
            If (connectionId = 25) Then
                Me.SecondActionModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 26) Then
                Me.Box01OR19 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 27) Then
                Me.Box01OR19GR20 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 28) Then
                Me.PlaneOR31 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 29) Then
                Me.PlaneOR31GR32 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 30) Then
                Me.CoverBackModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 31) Then
                Me.BottomCover = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 32) Then
                Me.TopCover = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 33) Then
                Me.VerticalCoverModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 34) Then
                Me.SpineBoxModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 35) Then
                Me.NoActionModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 36) Then
                Me.Box01OR39 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 37) Then
                Me.Box01OR39GR40 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 38) Then
                Me.PlaneOR51 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 39) Then
                Me.PlaneOR51GR52 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 40) Then
                Me.CoverModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 41) Then
                Me.DontNow = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 42) Then
                Me.GeomModel_7_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 43) Then
                Me.GeomModel_8_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 44) Then
                Me.FrontTopCover = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 45) Then
                Me.FrontBottomCover = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 46) Then
                Me.FrontDontNow = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 47) Then
                Me.GeomModel_11_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 48) Then
                Me.GeomModel_12_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 49) Then
                Me.FrontSpine = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 50) Then
                Me.GeomModel_13_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 51) Then
                Me.GeomModel_14_1 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 52) Then
                Me.FirstActionModel = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 53) Then
                Me.ExtrusionOR56 = CType(target,System.Windows.Media.Media3D.Model3DGroup)
                Return
            End If
            If (connectionId = 54) Then
                Me.ExtrusionOR56GR57 = CType(target,System.Windows.Media.Media3D.GeometryModel3D)
                Return
            End If
            If (connectionId = 55) Then
                Me.Shadow = CType(target,System.Windows.Controls.CheckBox)
                
                #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",404)
                AddHandler Me.Shadow.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.Shadow_Checked)
                
                #End ExternalSource
                
                #ExternalSource("..\..\..\..\View\Controls\Models3D\CDAndDVDCaseModel.xaml",404)
                AddHandler Me.Shadow.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.Shadow_Unchecked)
                
                #End ExternalSource
                Return
            End If
            Me._contentLoaded = true
        End Sub
    End Class
End Namespace

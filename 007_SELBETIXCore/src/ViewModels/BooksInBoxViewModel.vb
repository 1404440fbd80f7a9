Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.Helpers.MathHelper

Namespace ViewModels
''' <summary>
''' Preview of a box holding up to four books. Each book has its own spine and front material and
''' its own open/close action, and the box is scaled by the number of books.
''' </summary>
Public Class BooksInBoxViewModel
    Inherits Model3dViewModel

    ''' <summary>
    ''' Stores any value and always notifies. Unlike the offset, scaling and angle setters, it has
    ''' no LivePreview check.
    ''' </summary>
    Private f_ShadowTransform As Double
 
    Public Overrides Property ShadowTransform As Double
        Get
            Return f_ShadowTransform
        End Get
        Set(ByVal value As Double)
            f_ShadowTransform = value
            NotifyPropertyChanged("ShadowTransform")
        End Set
    End Property

    ''' <summary>
    ''' Every read calls ImageToMaterial again with the resource name; nothing is cached in this
    ''' class.
    ''' </summary>
    Public ReadOnly Property Paper As Material
        Get
            Return ImageToMaterial("SELBETIX.View.Pages.png")
        End Get
    End Property

    ''' <summary>
    ''' Like Paper, this makes a fresh ImageToMaterial call on each read, with the horizontal page
    ''' resource.
    ''' </summary>
    Public ReadOnly Property PaperHorizontal As Material
        Get
            Return ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
        End Get
    End Property

    ''' <summary>
    ''' Box and book materials start as Nothing and stay so until a caller assigns them. This class
    ''' loads none of them itself.
    ''' </summary>
    Private f_boxSide As Material

    ''' <summary>
    ''' Materials are compared by reference. Assigning the same instance again raises no
    ''' notification. This holds for every box and book material below.
    ''' </summary>
    Public Property BoxSide As Material
        Get
            Return f_boxSide
        End Get
        Set(ByVal value As Material)
            If Not value Is f_boxSide Then
                f_boxSide = value
                NotifyPropertyChanged("BoxSide")
            End If
        End Set
    End Property

 
    Private f_boxTop As Material

    Public Property BoxTop As Material
        Get
            Return f_boxTop
        End Get
        Set(ByVal value As Material)
            If Not value Is f_boxTop Then
                f_boxTop = value
                NotifyPropertyChanged("BoxTop")
            End If
        End Set
    End Property

    Private f_boxBack As Material

    Public Property BoxBack As Material
        Get
            Return f_boxBack
        End Get
        Set(ByVal value As Material)
            If Not value Is f_boxBack Then
                f_boxBack = value
                NotifyPropertyChanged("BoxBack")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Materials for all four books exist whatever BooksCount is, so lowering BooksCount does not
    ''' clear the materials of books beyond it.
    ''' </summary>
    Private f_book1Spine As Material

    Public Property Book1Spine As Material
        Get
            Return f_book1Spine
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book1Spine Then
                f_book1Spine = value
                NotifyPropertyChanged("Book1Spine")
            End If
        End Set
    End Property

    Private f_book1Front As Material

    Public Property Book1Front As Material
        Get
            Return f_book1Front
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book1Front Then
                f_book1Front = value
                NotifyPropertyChanged("Book1Front")
            End If
        End Set
    End Property

    Private f_book2Spine As Material

    Public Property Book2Spine As Material
        Get
            Return f_book2Spine
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book2Spine Then
                f_book2Spine = value
                NotifyPropertyChanged("Book2Spine")
            End If
        End Set
    End Property

    Private f_book2Front As Material

    Public Property Book2Front As Material
        Get
            Return f_book2Front
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book2Front Then
                f_book2Front = value
                NotifyPropertyChanged("Book2Front")
            End If
        End Set
    End Property

    Private f_book3Spine As Material

    Public Property Book3Spine As Material
        Get
            Return f_book3Spine
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book3Spine Then
                f_book3Spine = value
                NotifyPropertyChanged("Book3Spine")
            End If
        End Set
    End Property

    Private f_book3Front As Material

    Public Property Book3Front As Material
        Get
            Return f_book3Front
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book3Front Then
                f_book3Front = value
                NotifyPropertyChanged("Book3Front")
            End If
        End Set
    End Property

    Private f_book4Spine As Material

    Public Property Book4Spine As Material
        Get
            Return f_book4Spine
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book4Spine Then
                f_book4Spine = value
                NotifyPropertyChanged("Book4Spine")
            End If
        End Set
    End Property

    Private f_book4Front As Material

    Public Property Book4Front As Material
        Get
            Return f_book4Front
        End Get
        Set(ByVal value As Material)
            If Not value Is f_book4Front Then
                f_book4Front = value
                NotifyPropertyChanged("Book4Front")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the value as written. Only the getter flips the sign, so apart from zero the field and
    ''' the property always differ in sign.
    ''' </summary>
    Private  y_offset As Double
 
    ''' <summary>
    ''' The getter returns the stored value negated, so setting 0.1 reads back as -0.1. Writes are
    ''' ignored unless LivePreview is on.
    ''' </summary>
    Public Overrides Property YOffset As Double
        Get
            Return -y_offset
        End Get
            Set(value As Double)
            ' With LivePreview off, the write is dropped silently and no notification is raised,
            ' so the old value stays.
            If LivePreview = True Then
                y_offset=value
                NotifyPropertyChanged("YOffset")
            End If
            End Set
        End Property
 
    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            ' Start camera point for this model. A new Point3D is returned on each read.
            Return New Point3D(-0.05, 1.435, 0.145883)
        End Get
    End Property

    ''' <summary>
    ''' The reset value is 0.6 on each axis. With LockScale on, resetting one axis sets all three.
    ''' </summary>
    Public Overrides Sub ToStartScalingX()
        ' Goes through the XScaling setter, so it has no effect while LivePreview is off and
        ' follows LockScale like any other write.
        XScaling = 0.6
    End Sub

    Public Overrides Sub ToStartScalingY()
        YScaling = 0.6
    End Sub

    Public Overrides Sub ToStartScalingZ()
        ZScaling = 0.6
    End Sub

    Private x_scaling As Double
 
    Public Overrides Property XScaling As Double
        Get
            Return x_scaling
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_scaling = value
                ' The other axes are written through their fields, not their setters, so the limit
                ' of 2 that ZScaling applies under LockScale does not apply here: with LockScale
                ' on, an X of 3 sets all three axes to 3.
                If LockScale Then
                    y_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("YScaling")
                    NotifyPropertyChanged("ZScaling")
                End If
                ' Raised last, after any locked axes have been announced.
                NotifyPropertyChanged("XScaling")
            End If
        End Set
    End Property

    Private y_scaling As Double
  
    Public Overrides Property YScaling As Double
        Get
            Return y_scaling
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_scaling = value
                ' Same lock as XScaling, also with no upper limit, so only a Z write keeps to the
                ' limit of 2.
                If LockScale Then
                    x_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("XScaling")
                    NotifyPropertyChanged("ZScaling")
                End If
                NotifyPropertyChanged("YScaling")
            End If
        End Set
    End Property

    Private z_scaling As Double
 
    Public Overrides Property ZScaling As Double
        Get
            Return z_scaling
        End Get
        Set(value As Double)
            ' Dropped entirely while LivePreview is off, as with the other axes.
            If LivePreview = True Then
                ' With LockScale on, a Z value applies to all three axes only up to 2. A larger
                ' value changes no axis, but the ZScaling notification below is still raised.
                If LockScale AndAlso value <= 2 Then
                    y_scaling = value
                    x_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("YScaling")
                    NotifyPropertyChanged("XScaling")
                End If
                ' With LockScale off, only Z changes and X and Y keep their values.
                If LockScale = False Then z_scaling = value

                NotifyPropertyChanged("ZScaling")
            End If
        End Set
    End Property
  
 
    ''' <summary>
    ''' The four book actions stay Nothing until BooksCount is first set, which creates them.
    ''' </summary>
    Private f_firstAction As ModelAction

    Public Property FirstAction As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            ' Assigning an action here does not touch f_actionList, so the list can keep an older
            ' instance for that book until ActionList or BooksCount is set again.
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property

   
    Private f_secondAction As ModelAction

    Public Property SecondAction As ModelAction
        Get
            Return f_secondAction
        End Get
        Set(ByVal value As ModelAction)
            f_secondAction = value
            NotifyPropertyChanged("SecondAction")
        End Set
    End Property

  
    Private f_thirdAction As ModelAction

    Public Property ThirdAction As ModelAction
        Get
            Return f_thirdAction
        End Get
        Set(ByVal value As ModelAction)
            f_thirdAction = value
            NotifyPropertyChanged("ThirdAction")
        End Set
    End Property

    
    Private f_forthAction As ModelAction

    Public Property ForthAction As ModelAction
        Get
            Return f_forthAction
        End Get
        Set(ByVal value As ModelAction)
            f_forthAction = value
            NotifyPropertyChanged("ForthAction")
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and, once BooksCount is set, holds one action per book in book order.
    ''' BooksCount and the ActionList setter clear and refill this list in place.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction)

    Public Overrides Property ActionList As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            ' The caller's list object itself is kept and then edited in place, so the caller sees
            ' any trimming or padding. A Nothing list throws at Count below.
            f_actionList = value
             
            ' Built in book order so that position i in the list maps to book i. A BooksCount
            ' above 4 makes the index run past its four entries.
            Dim newlist = New List(Of ModelAction)
            newlist.AddRange({f_firstAction, f_secondAction, f_thirdAction, f_forthAction})
            ' Too many entries: all the given entries are dropped and replaced by the book
            ' actions. For example, BooksCount 2 with a list of three gives FirstAction and
            ' SecondAction.
            If f_actionList.Count > BooksCount Then
                f_actionList.Clear()
                For i = 1 To BooksCount
                    f_actionList.Add(newlist(i - 1))
                Next

            End If

            ' Too few entries: the given entries are kept and the missing positions are filled
            ' from the book actions. For example, BooksCount 3 with a list of one keeps that entry
            ' and adds SecondAction and ThirdAction. A list of the right length is kept as given.
            If f_actionList.Count < BooksCount Then
                For i = f_actionList.Count + 1 To BooksCount
                    f_actionList.Add(newlist(i - 1))
                Next
            End If
            NotifyPropertyChanged("ActionList")
           
        End Set
    End Property

    Dim f_shadowPosition As Point3D

    Public Overrides Property ShadowPosition As Point3D
        Get
            Return f_shadowPosition
        End Get
        Set(ByVal value As Point3D)
            ' Shadow and reflection placement values are stored and announced on every write, with
            ' no LivePreview check and no change test, so assigning an equal value still notifies.
            f_shadowPosition = value
            NotifyPropertyChanged("ShadowPosition")
        End Set
    End Property

    Dim f_AngelX As Double
    Public Overrides Property ShadowAngelX As Double
        Get
            Return f_AngelX
        End Get
        Set(ByVal value As Double)
            f_AngelX = value
            NotifyPropertyChanged("ShadowAngelX")
        End Set
    End Property

    Dim f_AngelZ As Double
    Public Overrides Property ShadowAngelZ As Double
        Get
            Return f_AngelZ
        End Get
        Set(ByVal value As Double)
            f_AngelZ = value
            NotifyPropertyChanged("ShadowAngelZ")
        End Set
    End Property

    Dim f_ReflectionPosition As Point3D
    Public Overrides Property ReflectionPosition As Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionPosition = value
            NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Dim f_ReflectionRotate As Point3D
    Public Overrides Property ReflectionRotate As Point3D
        Get
            Return f_ReflectionRotate
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionRotate = value
            NotifyPropertyChanged("ReflectionRotate")
        End Set
    End Property

    Private f_RfOpPosition As Point3D
    Public Overrides Property RfOpPosition As Point3D
        Get
            Return f_RfOpPosition
        End Get
        Set(ByVal value As Point3D)
            f_RfOpPosition = value
            NotifyPropertyChanged("RfOpPosition")
        End Set
    End Property

    Private f_RfOpScale As Point3D
    Public Overrides Property RfOpScale As Point3D
        Get
            Return f_RfOpScale
        End Get
        Set(ByVal value As Point3D)
            f_RfOpScale = value
            NotifyPropertyChanged("RfOpScale")
        End Set
    End Property

    Private x_angle_model As Double
    ''' <summary>
    '''X angle
    ''' </summary>
    Public Overrides Property XAngleModel As Double
        Get
            Return x_angle_model
        End Get
        Set(ByVal Value As Double)
            ' Writes are dropped while LivePreview is off, so neither the angle nor
            ' TansformScaleShadow changes.
            If LivePreview Then
                x_angle_model = Value
                If (Value <= 0 AndAlso Value >= -90) Then
                    ' Angles from -90 to 0 map to a shadow scale of Value / 150, so -90 gives -0.6
                    ' and -45 gives -0.3. Positive angles and those below -90 give 0.
                    TansformScaleShadow = Value / 150
                Else
                    TansformScaleShadow = 0
                End If
                NotifyPropertyChanged("XAngleModel")
            End If
        End Set
    End Property
    Private skew_Shadow As Double
    ''' <summary>
    ''' Transform Skew
    ''' </summary>
    Public Overrides Property SkewShadow As Double
        Get
            Return skew_Shadow
        End Get
        Set(ByVal Value As Double)
            ' Same LivePreview rule: while it is off, the skew and TansformSkewShadow keep their
            ' old values.
            If LivePreview Then
                skew_Shadow = Value
                ' The result is always 0 or negative, whatever the sign of the input: 250 and -250
                ' both give -0.5.
                TansformSkewShadow = Math.Abs(Value / 500) * -1
                NotifyPropertyChanged("SkewShadow")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the count exactly as written. A count of 0 leaves the action list empty and
    ''' BoxXScaling at 0.
    ''' </summary>
    Dim f_BooksCount As Integer
    ''' <summary>
    ''' Each write creates four fresh open/close actions, replacing any earlier ones and their
    ''' state. It then refills the action list with the first BooksCount of them, in book order.
    ''' </summary>
    Public Overrides Property BooksCount As Integer
        Get
            Return f_BooksCount
        End Get
        Set(ByVal value As Integer)
            ' Unlike the scaling and angle setters, this runs whether LivePreview is on or not.
            f_BooksCount = value
            ' Assigned through the properties, so each new action raises its own change
            ' notification before the list is rebuilt.
            FirstAction = New ModelAction("Book1 Open/Close", 0.05, -0.1, 0.1)
            SecondAction = New ModelAction("Book2 Open/Close", 0.085, -0.1, 0.1)
            ThirdAction = New ModelAction("Book3 Open/Close", -0.02, -0.1, 0.1)
            ForthAction = New ModelAction("Book4 Open/Close", 0, -0.1, 0.1)

            ' Read after the four assignments above, so the array holds the new instances, in book
            ' order.
            Dim actionArray = {f_firstAction, f_secondAction, f_thirdAction, f_forthAction}
            ' Cleared in place, so the same list object stays in f_actionList, and anything
            ' holding it sees the new entries.
            f_actionList.Clear()


            ' BooksCount must be between 0 and 4, because actionArray has four entries.
            For i = 0 To value - 1
                f_actionList.Add(actionArray(i))

            Next

            ' Only BooksCount and BoxXScaling are announced here. The action list is changed in
            ' place with no ActionList notification.
            NotifyPropertyChanged("BooksCount")
            ' BoxXScaling is computed from BooksCount, so it must be announced whenever the count
            ' changes.
            NotifyPropertyChanged("BoxXScaling")

            
        End Set
    End Property
    ''' <summary>
    ''' The box width grows 0.25 per book: 2 books give 0.5, 4 books give 1.0. There is no As
    ''' clause, so the property is typed Object.
    ''' </summary>
    Public ReadOnly Property BoxXScaling
        Get
            Return BooksCount * 0.25
        End Get
    End Property
     
    ''' <summary>
    ''' These are binding paths to each action's ActionValue, in book order. The list always has all
    ''' four entries whatever BooksCount is, and a new list is built on each read.
    ''' </summary>
    ReadOnly Property ActionsNameList As List(Of String)
        Get
            Return New List(Of String)({"FirstAction.ActionValue", "SecondAction.ActionValue", "ThirdAction.ActionValue", "ForthAction.ActionValue"})
        End Get
    End Property

End Class
End Namespace

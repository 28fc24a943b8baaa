' Implements a fixed 12 by 12 pixel toggle whose visible state is a background picture taken from
' ImageList. Clicks, the Checked and Color setters, Enabled changes, mouse enter and leave, and
' Load all end in SelectImage. SelectImage picks the picture from mChecked, mMouseOnControl,
' mColor and Enabled. CheckedChanged is raised after each click and after a Checked assignment
' that changes the value. The size, size limits, background image, layout and ForeColor are hidden
' from editors and the designer.
<System.ComponentModel.DefaultEvent("CheckedChanged")> _
Partial Public Class SingleBitInput

    Event CheckedChanged As CheckedChangedEventHandler
    Delegate Sub CheckedChangedEventHandler(sender As Object, e As System.EventArgs)

    Enum ForeColorValues
        Blue
        Red
    End Enum

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyBase.Size = New System.Drawing.Size(12, 12)
        ' Both limits copy the 12 by 12 Size set just above, which locks the control to that size,
        ' so Size must be assigned first.
        MyBase.MaximumSize = Size
        MyBase.MinimumSize = Size

    End Sub

    ''' <summary>
    ''' When checked, the picture is 3 if disabled, 5 or 7 under the mouse, and 0 or 1 otherwise.
    ''' When unchecked, it is 4 if disabled, 6 or 8 under the mouse, and 2 otherwise, so the idle
    ''' unchecked picture ignores Color. Blue takes the lower index of each pair.
    ''' </summary>
    Private Sub SelectImage()
        If mChecked = True Then
            If Not Enabled Then
                BackgroundImage = ImageList.Images(3)
            ElseIf mMouseOnControl Then
                If mColor = ForeColorValues.Blue Then BackgroundImage = ImageList.Images(5) Else BackgroundImage = ImageList.Images(7)
            Else
                If mColor = ForeColorValues.Blue Then BackgroundImage = ImageList.Images(0) Else BackgroundImage = ImageList.Images(1)
            End If
        Else
            If Not Enabled Then
                BackgroundImage = ImageList.Images(4)
            ElseIf mMouseOnControl Then
                If mColor = ForeColorValues.Blue Then BackgroundImage = ImageList.Images(6) Else BackgroundImage = ImageList.Images(8)
            Else
                BackgroundImage = ImageList.Images(2)
            End If
        End If
    End Sub

    ' toggle value when clicked
    Private Sub BitInput_Click(sender As Object, e As System.EventArgs) Handles Me.Click
        ' A click toggles the value and raises CheckedChanged unconditionally, unlike the Checked
        ' setter.
        mChecked = Not mChecked
        SelectImage()
        RaiseEvent CheckedChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub BitInput_EnabledChanged(sender As Object, e As System.EventArgs) Handles Me.EnabledChanged
        SelectImage()
    End Sub

    ' set the mouseOnControl bool property and change the image
    Private Sub BitInput_MouseEnter(sender As Object, e As System.EventArgs) Handles Me.MouseEnter
        mMouseOnControl = True
        SelectImage()
    End Sub

    ' reset mouseOnControl bool property and change the image
    Private Sub BitInput_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave
        mMouseOnControl = False
        SelectImage()
    End Sub

    Private mChecked As Boolean
    Property Checked As Boolean
        Get
            Return mChecked
        End Get
        Set(value As Boolean)
            ' Assigning the current value does nothing, so no image change or event follows.
            If Not value = mChecked Then
                mChecked = value
                SelectImage()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ' Show the right image when the control loads
    Private Sub BitInput_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        SelectImage()
    End Sub

    ''' <summary>
    ''' True between MouseEnter and MouseLeave; SelectImage uses it to choose the hover pictures.
    ''' </summary>
    Private mMouseOnControl As Boolean
    Private mColor As ForeColorValues
    Property Color As ForeColorValues
        Get
            Return mColor
        End Get
        Set(value As ForeColorValues)
            ' Changing Color redraws the control but raises no event.
            mColor = value
            SelectImage()
        End Set
    End Property

    ''' <summary>
    ''' These properties only forward to the base class. The attributes keep them out of the
    ''' property grid and IntelliSense and stop the designer from writing their values into
    ''' generated code.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property MaximumSize As System.Drawing.Size
        Get
            Return MyBase.MaximumSize
        End Get
        Set(value As System.Drawing.Size)
            MyBase.MaximumSize = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property MinimumSize As System.Drawing.Size
        Get
            Return MyBase.MinimumSize
        End Get
        Set(value As System.Drawing.Size)
            MyBase.MinimumSize = value
        End Set
    End Property

    ''' <summary>
    ''' Declared with Overloads, so it shadows rather than overrides the base Size; code holding a
    ''' Control reference reaches the base property.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overloads Property Size As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(value As System.Drawing.Size)
            MyBase.Size = value
        End Set
    End Property

    ''' <summary>
    ''' SelectImage owns this value, so an image set from outside is replaced at the next state
    ''' change.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property BackgroundImage As System.Drawing.Image
        Get
            Return MyBase.BackgroundImage
        End Get
        Set(value As System.Drawing.Image)
            MyBase.BackgroundImage = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property BackgroundImageLayout As System.Windows.Forms.ImageLayout
        Get
            Return MyBase.BackgroundImageLayout
        End Get
        Set(value As System.Windows.Forms.ImageLayout)
            MyBase.BackgroundImageLayout = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides Property ForeColor As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As System.Drawing.Color)
            MyBase.ForeColor = value
        End Set
    End Property


End Class

''' <summary>
''' Shows a five-star rating. The azs value picks how many of e1 through e5 show image 1 of ILStars,
''' counting from e1, while the rest show image 0. Each click handler sets azs to its own position
''' unless MyReadOnly is set. Every assignment to azs redraws through RefreshStars.
''' </summary>
Public Class MyRating
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Backing value for azs. It defaults to 0, which shows no filled stars. Writing it directly
    ''' skips RefreshStars, so the images would not change.
    ''' </summary>
    Private Property _Rating As Integer = 0
    Public Property azs() As Integer
        Get
            Return _Rating
        End Get
        Set(value As Integer)
            _Rating = value
            ' Redraws right away so the images always match the value. For example, setting 3
            ' gives image 1 on e1 to e3 and image 0 on e4 and e5.
            RefreshStars()
        End Set
    End Property

    ''' <summary>
    ''' Only the click handlers check this flag, so assigning azs from code still works while it is
    ''' set.
    ''' </summary>
    Private Property _ReadOnly As Boolean = False
    Public Property MyReadOnly() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            _ReadOnly = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub RefreshStars()
        ' Case Else covers 0, negative values and anything above 5 by showing image 0 everywhere.
        ' The stored value is not clamped, so azs = 7 keeps returning 7.
        Select Case azs
            Case 1
                e1.Image = ILStars.Images(1)
                e2.Image = ILStars.Images(0)
                e3.Image = ILStars.Images(0)
                e4.Image = ILStars.Images(0)
                e5.Image = ILStars.Images(0)
            Case 2
                e1.Image = ILStars.Images(1)
                e2.Image = ILStars.Images(1)
                e3.Image = ILStars.Images(0)
                e4.Image = ILStars.Images(0)
                e5.Image = ILStars.Images(0)
            Case 3
                e1.Image = ILStars.Images(1)
                e2.Image = ILStars.Images(1)
                e3.Image = ILStars.Images(1)
                e4.Image = ILStars.Images(0)
                e5.Image = ILStars.Images(0)
            Case 4
                e1.Image = ILStars.Images(1)
                e2.Image = ILStars.Images(1)
                e3.Image = ILStars.Images(1)
                e4.Image = ILStars.Images(1)
                e5.Image = ILStars.Images(0)
            Case 5
                e1.Image = ILStars.Images(1)
                e2.Image = ILStars.Images(1)
                e3.Image = ILStars.Images(1)
                e4.Image = ILStars.Images(1)
                e5.Image = ILStars.Images(1)
            Case Else
                e1.Image = ILStars.Images(0)
                e2.Image = ILStars.Images(0)
                e3.Image = ILStars.Images(0)
                e4.Image = ILStars.Images(0)
                e5.Image = ILStars.Images(0)
        End Select
    End Sub

    Private Sub e1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles e1.Click
        ' Clicking the star that is already set assigns the same value again and only redraws. No
        ' click can bring the rating back to 0.
        If MyReadOnly = False Then azs = 1
    End Sub

    Private Sub e2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles e2.Click
        If MyReadOnly = False Then azs = 2
    End Sub

    Private Sub e3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles e3.Click
        If MyReadOnly = False Then azs = 3
    End Sub

    Private Sub e4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles e4.Click
        If MyReadOnly = False Then azs = 4
    End Sub

    Private Sub e5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles e5.Click
        If MyReadOnly = False Then azs = 5
    End Sub
End Class

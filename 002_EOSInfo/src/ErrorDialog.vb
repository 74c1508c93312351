''' <summary>
''' A Windows Forms error dialog that exposes its title, message, detail text and help link as
''' properties stored directly in its controls. DetailedView switches between a compact 500x168
''' layout and an expanded 500x450 layout that shows the detail box. When it switches, it moves the
''' close button and both links and changes the details link's text. Turning CanShowDetail off hides
''' the details link and collapses an expanded view. The window caption is built from the product
''' name when the form loads.
''' </summary>
Public Class ErrorDialog
    Public Property Title() As String
        Get
            Return Me.lblTitle.Text
        End Get
        Set(ByVal value As String)
            Me.lblTitle.Text = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Me.lblMessage.Text = value
        End Set
    End Property
    Public Property Details() As String
        Get
            Return Me.rtDetail.Text
        End Get
        Set(ByVal value As String)
            Me.rtDetail.Text = value
        End Set
    End Property
    Public Property HelpLink() As String
        Get
            ' The help target is kept in the link's Tag, not in its visible text.
            Return CStr(Me.lnkHelp.Tag)
        End Get
        Set(ByVal value As String)
            ' A null or empty value hides the link and stores an empty Tag, so after any
            ' assignment the getter returns an empty string rather than Nothing.
            If String.IsNullOrEmpty(value) Then
                Me.lnkHelp.Visible = False
                Me.lnkHelp.Tag = ""
            Else
                Me.lnkHelp.Visible = True
                Me.lnkHelp.Tag = value
            End If
        End Set
    End Property
    Public Property CanShowDetail() As Boolean
        Get
            Return Me.lnkDetails.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.lnkDetails.Visible = value
            ' Collapsing here keeps the detail box from staying open once the link that toggles it
            ' is hidden.
            If value = False AndAlso Me.DetailedView = True Then
                Me.DetailedView = False
            End If
        End Set
    End Property
    Public Property DetailedView() As Boolean
        Get
            ' The detail box's visibility is the only record of the current mode; no separate
            ' field holds it.
            Return Me.rtDetail.Visible
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' In the expanded layout the form grows by 282 pixels (168 to 450), and the close
                ' button and links move down by 292 (99 to 391 and 104 to 396).
                Me.Size = New System.Drawing.Size(500, 450)
                Me.rtDetail.Visible = True

                Me.cmdClose.Location = New System.Drawing.Point(405, 391)
                Me.lnkDetails.Location = New System.Drawing.Point(12, 396)
                Me.lnkHelp.Location = New System.Drawing.Point(97, 396)

                ' The anchors are the same in both branches: the links stay at the bottom left,
                ' the close button at the bottom right, and the detail box stretches on all four
                ' sides, so a later resize keeps them placed.
                Me.lnkDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
                Me.lnkHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
                Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Me.rtDetail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                            Or System.Windows.Forms.AnchorStyles.Left) _
                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Me.lnkDetails.Text = "Hide Details"
            Else
                ' The collapsed layout puts the buttons and links just under the message and hides
                ' the detail box.
                Me.Size = New System.Drawing.Size(500, 168)
                Me.rtDetail.Visible = False

                Me.cmdClose.Location = New System.Drawing.Point(405, 99)
                Me.lnkDetails.Location = New System.Drawing.Point(12, 104)
                Me.lnkHelp.Location = New System.Drawing.Point(97, 104)

                Me.lnkDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
                Me.lnkHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
                Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Me.rtDetail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                            Or System.Windows.Forms.AnchorStyles.Left) _
                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Me.lnkDetails.Text = "Show Details"
            End If
        End Set
    End Property

    Private Sub ErrorDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For example, a product name of Foo gives the caption "Foo Error".
        Me.Text = My.Application.Info.ProductName & " Error"
    End Sub

    Private Sub lnkDetails_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDetails.LinkClicked
        ' Each click flips the mode, and the DetailedView setter redoes the whole layout.
        Me.DetailedView = Not Me.DetailedView
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub lnkHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked

    End Sub

End Class

''' <summary>
''' A start-up form whose background image, module caption, two web links and help PDF all depend on
''' VerPers, which must be set before the form is shown so that Load sees it. Load builds an
''' ImgStore.ListImages for the chosen variant and uses its image as the background. The link labels
''' hand addresses or file paths to the shell, and FormClosed releases the image store that Load
''' created. Values 1 and 3 share a branch for the image and both links, but the help handler reacts
''' to 1 only.
''' </summary>
Public Class frm_StartDemo
    ''' <summary>
    ''' Backing field for VerPers. An Int16 starts at 0, so a form shown without setting the
    ''' property takes every 0 branch.
    ''' </summary>
    Private _VerPers As Int16

    Private MyImg As ImgStore.ListImages
#Region " Property ------------------------------------------------"
    ''' <summary>
    ''' Selects the variant. The branches below handle 0 to 5, and any other value skips every
    ''' branch.
    ''' </summary>
    Public Property VerPers() As Int16
        Get
            Return _VerPers
        End Get
        Set(ByVal value As Int16)
            _VerPers = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Picks the image set and caption for the variant. For example, VerPers = 3 fails the 0 and 2
    ''' tests, matches the "1 Or 3" test and gets the TDemo set with the full module list.
    ''' </summary>
    Private Sub frm_StartDemo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim MyWebImg As Image

        If VerPers = 0 Then
            MyImg = New ImgStore.ListImages(ImgStore.Prg.ThPdemo)
            Me.LblModuli.Text = "( Moduli abilitati: T M D P E A N R S )"
        ElseIf VerPers = 2 Then
            MyImg = New ImgStore.ListImages(ImgStore.Prg.ThP_tr_demo)
            Me.LblModuli.Text = "( Moduli abilitati: T M D P E A N R S )"
        ElseIf VerPers = 1 Or VerPers = 3 Then
            MyImg = New ImgStore.ListImages(ImgStore.Prg.TDemo)
            Me.LblModuli.Text = "( Moduli abilitati: T M D P E A N R S )"

        ElseIf VerPers = 4 Then
            MyImg = New ImgStore.ListImages(ImgStore.Prg.CubeDesk)
            ' Only variant 4 gets a different caption. Every other handled value shows the same
            ' module list.
            Me.LblModuli.Text = "( Modulo PRO + NUV + AGRI )"
        ElseIf VerPers = 5 Then
            MyImg = New ImgStore.ListImages(ImgStore.Prg.OvermapDemo)
            Me.LblModuli.Text = "( Moduli abilitati: T M D P E A N R S )"
        End If
        ' Imposta l'immagine come sfondo 
        MyWebImg = MyImg.ImgLoad
        ' The image from the set chosen above becomes the form background.
        Me.BackgroundImage = MyWebImg
    End Sub

    Private Sub frm_StartDemo_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the image store created in Load, so it lives exactly as long as the form is
        ' open.
        MyImg.Dispose()
        MyBase.Dispose()
    End Sub


    Private Sub LblExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblExit.Click
        ' Close raises FormClosed, which is where the image store gets released.
        Me.Close()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Process.Start with an address opens it in the shell's default handler. Values 2 and 5 share
    ''' the same video address, and 1 and 3 share the blog page.
    ''' </summary>
    Private Sub LblLink1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblLink1.Click

        If VerPers = 0 Then
            System.Diagnostics.Process.Start("http://www.vendor.example/site/presentazione_7.html")
        ElseIf VerPers = 2 Then
            System.Diagnostics.Process.Start("https://www.youtube.com/watch?v=7Y2DWMNQK_U")
        ElseIf VerPers = 1 Or VerPers = 3 Then
            System.Diagnostics.Process.Start("http://blog.vendor.example/2014/05/15/interfaccia-e-primi-settaggi/")
        ElseIf VerPers = 4 Then
            System.Diagnostics.Process.Start("https://www.partner.example/it/project/cube-desk/#tutorial")
        ElseIf VerPers = 5 Then
            System.Diagnostics.Process.Start("https://www.youtube.com/watch?v=7Y2DWMNQK_U")
        End If

    End Sub

    ''' <summary>
    ''' Same branch layout as the first link. Variant 4 opens the same address here as in the first
    ''' link.
    ''' </summary>
    Private Sub LblLink2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblLink2.Click

        If VerPers = 0 Then
            System.Diagnostics.Process.Start("http://www.vendor.example/site/video_index.html")
        ElseIf VerPers = 2 Then
            System.Diagnostics.Process.Start("https://www.youtube.com/user/DrasanexTV")
        ElseIf VerPers = 1 Or VerPers = 3 Then
            System.Diagnostics.Process.Start("http://blog.vendor.example/2014/05/09/software-topografia-presentazione/")
        ElseIf VerPers = 4 Then
            System.Diagnostics.Process.Start("https://www.partner.example/it/project/cube-desk/#tutorial")
        ElseIf VerPers = 5 Then
            System.Diagnostics.Process.Start("https://www.youtube.com/user/DrasanexTV")
        End If

    End Sub

    Private Sub LblLink3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblLink3.Click
        AvviaGuida()
    End Sub

    ''' <summary>
    ''' Builds each path from Application.StartupPath, so the PDFs must sit beside the executable.
    ''' Checking File.Exists first turns a missing file into a warning box instead of a failed
    ''' Process.Start. There is no branch for VerPers = 3, so for that variant the help link does
    ''' nothing.
    ''' </summary>
    Private Sub AvviaGuida()
        If VerPers = 0 Then
            If System.IO.File.Exists(Application.StartupPath & "\" & "guida_drasanex.pdf") = True Then
                System.Diagnostics.Process.Start(Application.StartupPath & "\" & "guida_drasanex.pdf")
            Else
                MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        ElseIf VerPers = 2 Then
            If System.IO.File.Exists(Application.StartupPath & "\" & "guida_drasanex_tr.pdf") = True Then
                System.Diagnostics.Process.Start(Application.StartupPath & "\" & "guida_drasanex_tr.pdf")
            Else
                MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        ElseIf VerPers = 1 Then
            If System.IO.File.Exists(Application.StartupPath & "\" & "guida_topografo.pdf") = True Then
                System.Diagnostics.Process.Start(Application.StartupPath & "\" & "guida_topografo.pdf")
            Else
                MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        ElseIf VerPers = 4 Then
            If System.IO.File.Exists(Application.StartupPath & "\" & "guida_cube_desk.pdf") = True Then
                System.Diagnostics.Process.Start(Application.StartupPath & "\" & "guida_cube_desk.pdf")
            Else
                MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        ElseIf VerPers = 5 Then
            If System.IO.File.Exists(Application.StartupPath & "\" & "guida_overmap.pdf") = True Then
                System.Diagnostics.Process.Start(Application.StartupPath & "\" & "guida_overmap.pdf")
            Else
                MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
End Class

Imports CVSoil

''' <summary>
''' The start of the program and the rules it rests on.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' The main form (the application's own instance, as OnCreateMainForm takes it) is created and
    ''' loaded: a new project with one zone in the tree, the ribbon and the status bar, no error
    ''' left by the start; with no licence the copy runs as DEMO.
    ''' </summary>
    <Fact>
    Public Sub MainFormStartsAndLoadsAsDemo()
        Dim f As MDIParent1 = CVSoil.My.MyProject.Forms.MDIParent1
        Using New Risposte()
            f.Show()
            Application.DoEvents()
        End Using
        Try
            Assert.True(f.Visible)
            Assert.Empty(ClassPub.ElencoErrori)
            Assert.Equal(ClassRegistrazione.EVersion.DEMO, ClassRegistrazione.VersioneGPA_WP())
            Assert.Equal(1, Progetto.Zone.Count)
            Assert.Equal(1, f.TreeView1.Nodes.Count)
            Assert.True(f.C1Ribbon1.Visible)
            Assert.Contains(f.Controls.Cast(Of Control)(), Function(c) TypeOf c Is C1.Win.Ribbon.C1StatusBar)
            Assert.False(CVSoil.My.MyProject.Forms.FormSplsh.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The licence gates in front of the jobs: the unlicensed copy is refused where the caller
    ''' does not hide the DEMO notice, and passes where it does.
    ''' </summary>
    <Fact>
    Public Sub LicenceGatesRefuseAnUnlicensedCopy()
        ClassRegistrazione.LicenzaGPA_WP = New GeostruLicenseWP.Class_WPActivation()
        Using n As New NotifyIcon()
            Assert.False(Module_PreClickOnce.VerificaLicenza(n, True, False))
            Assert.True(Module_PreClickOnce.AvvisoVersione(n, False, True))
        End Using
    End Sub

End Class

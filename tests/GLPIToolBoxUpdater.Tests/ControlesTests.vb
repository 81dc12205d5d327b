Imports System.ComponentModel
Imports System.Reflection

' J22 : mise en forme d'un formulaire et contrôles Control_CButton et Control_Spinning.
Public Class ControlesTests

    <Fact>
    Public Sub J22_Personalisation_D_Un_Formulaire_Selon_Les_Tags()
        ' Builds a form with tagged and untagged controls, some nested in a panel, runs
        ' P_Personalisation_IU once, then checks the styling expected for each tag.
        Using f As New Form With {.Size = New Size(400, 300)}
            Dim titre As New Label With {.Tag = "Titre1"}
            Dim texte As New Label()
            Dim panneau As New Panel()
            Dim mini As New TextBox With {.Tag = "Mini"}
            Dim sans As New Button With {.Tag = "Sans"}
            Dim petit As New Control_CButton With {.Tag = "Petit"}
            Dim liste As New ComboBox()
            ' Putting these four inside a panel checks that the styling reaches controls that are
            ' not direct children of the form.
            panneau.Controls.AddRange({mini, sans, petit, liste})
            f.Controls.AddRange({titre, texte, panneau})

            P_Personalisation_IU(f)

            Assert.Equal(Color.White, f.BackColor)
            ' MaximumSize and MinimumSize both equal to the 400×300 Size mean the form is expected
            ' to be locked at that size.
            Assert.Equal(f.Size, f.MaximumSize)
            Assert.Equal(f.Size, f.MinimumSize)
            ' Arrays compare element by element, so this single assertion checks both labels: the
            ' Titre1 tag and an untagged label are expected to get different fonts.
            Assert.Equal({Texte_Police_Titre1, Texte_Police}, {titre.Font, texte.Font})
            Assert.Equal(Texte_Couleur, texte.ForeColor)
            ' Les contrôles du panneau sont mis en forme eux aussi.
            Assert.Equal(Texte_Police_Mini, mini.Font)
            Assert.Equal(BorderStyle.FixedSingle, mini.BorderStyle)
            ' The colour is compared as ARGB because Color equality also compares names, so a
            ' colour built from values would not equal Color.Black.
            Assert.Equal({Color.Black.ToArgb(), 1}, {sans.FlatAppearance.BorderColor.ToArgb(), sans.FlatAppearance.BorderSize})
            Assert.Equal({4, Bordure_Taille_Petite}, {petit.Button_BorderRadius, petit.Button_BorderSize})
            Assert.Equal(Bordure_Couleur, petit.Button_BorderColor)
            ' The expected 400 matches the form width set above, not the panel's width.
            Assert.Equal(400, liste.DropDownWidth)
        End Using
    End Sub

    ''' <summary>
    ''' Shows a form so that the button is created at its default size, then paints it with
    ''' DrawToBitmap; the returned bitmap outlives the Using block, which disposes only the form and
    ''' its controls.
    ''' </summary>
    Private Shared Function Dessin(rayon As Integer) As Bitmap
        Using f As New Form With {.BackColor = Color.White}
            Dim bouton As New Control_CButton With {.Button_BorderColor = Color.Lime, .Button_BorderSize = 2, .Button_BorderRadius = rayon}
            f.Controls.Add(bouton)
            f.Show()
            Dim image As New Bitmap(bouton.Width, bouton.Height)
            bouton.DrawToBitmap(image, New Rectangle(0, 0, bouton.Width, bouton.Height))
            Return image
        End Using
    End Function

    <Fact>
    Public Sub J22_CButton_Dessine_Sa_Bordure_Carree_Ou_Arrondie()
        Dim carre = Dessin(0)
        ' With radius 0, the corner and points on all four edges are lime; the points (149,20) and
        ' (75,39) assume a 150×40 button.
        Assert.Equal(Color.Lime.ToArgb(), carre.GetPixel(0, 0).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), carre.GetPixel(0, 20).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), carre.GetPixel(149, 20).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), carre.GetPixel(75, 39).ToArgb())
        Assert.NotEqual(Color.Lime.ToArgb(), carre.GetPixel(75, 20).ToArgb())

        ' Arrondie, la bordure passe à l'intérieur d'un trait de la couleur du parent, coins exclus.
        Dim arrondi = Dessin(8)
        ' With radius 8, the lime edge moves in: x=2 instead of 0 on the side and y=38 instead of
        ' 39 at the bottom.
        Assert.Equal(Color.Lime.ToArgb(), arrondi.GetPixel(2, 20).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), arrondi.GetPixel(75, 38).ToArgb())
        Assert.Equal(Color.White.ToArgb(), arrondi.GetPixel(0, 20).ToArgb())
        Assert.NotEqual(Color.Lime.ToArgb(), arrondi.GetPixel(0, 0).ToArgb())
        Assert.NotEqual(Color.Lime.ToArgb(), arrondi.GetPixel(75, 20).ToArgb())
    End Sub

    <Fact>
    Public Sub J22_Spinning_Suit_Spin_State_Et_Le_Signale()
        Dim roue As New Control_Spinning()
        ' The timer is read by reflection from the private instance field named timer, so renaming
        ' that field breaks this test.
        Dim minuteur = CType(GetType(Control_Spinning).GetField("timer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(roue), Timer)
        Dim changements As New List(Of String)
        ' The cast means Control_Spinning is expected to implement INotifyPropertyChanged; every
        ' property name it raises is recorded.
        AddHandler CType(roue, INotifyPropertyChanged).PropertyChanged, Sub(s, e) changements.Add(e.PropertyName)
        ' A new control is expected to be spinning already.
        Assert.True(minuteur.Enabled)

        roue.Spin_State = False
        Assert.False(minuteur.Enabled)
        ' Changer la couleur de fond ne relance pas un contrôle arrêté.
        roue.BackColor = Color.White
        Assert.False(minuteur.Enabled)
        roue.Spin_State = True
        Assert.True(minuteur.Enabled)
        ' Exactly two entries, one per Spin_State assignment: the BackColor change is expected to
        ' raise no PropertyChanged at all through this interface.
        Assert.Equal({"Spin_State", "Spin_State"}, changements)
    End Sub

End Class

' On load, the form registers itself with the shared surfaces collection, enables a fixed-size app
' bar, and builds a three-state custom rollup button from one resource strip; on close it
' unregisters itself.
Imports System.ComponentModel
Imports Meltevex.MagForms

Public Class AnotherForm

   Private WithEvents stickySurf As StickySurface

   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

   Private Sub AnotherForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      Dim btnBmp As Bitmap
      Dim range As Integer
      Dim gr As Graphics

      ' The returned surface is kept in the field so that its AppBar and Rollup settings can be
      ' set below.
      stickySurf = surfacesCollection.Add(Me)

      stickySurf.AppBar.Enabled = True
      stickySurf.AppBar.Sizable = False
      stickySurf.AppBar.AutoResetAutoHide = False

      stickySurf.Rollup.CustomButton = True
      With New System.Resources.ResourceManager("DemoApplication.CustomButtons", System.Reflection.Assembly.GetExecutingAssembly)
         btnBmp = .GetObject("CustomButtons")
      End With

      For range = 0 To 2  'range must go from RollupSupport.CustomButtonStates.Normal(0) to RollupSupport.CustomButtonStates.Pressed(2)
         stickySurf.Rollup.CustomButtonBitmap(range) = New System.Drawing.Bitmap(17, 17)
         gr = Graphics.FromImage(stickySurf.Rollup.CustomButtonBitmap(range))
         ' Each state copies the 17-pixel-wide slice at x = 17 * range, so state 2 takes pixels 34
         ' to 50 of the strip.
         gr.DrawImage(btnBmp, 0, 0, New Rectangle(17 * range, 0, 17, 17), GraphicsUnit.Pixel)
         gr.Dispose()
      Next
      ' The strip is disposed only after all three copies are drawn into their own bitmaps.
      btnBmp.Dispose()

   End Sub

   Private Sub AnotherForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
      ' This pairs with the Add call in Load.
      surfacesCollection.Remove(Me)

   End Sub
End Class

' Stand-in for PowerPoint, which these machines do not have: it keeps what the program sets and
' prints a line for each slide added.
Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSlideLayout
        ppLayoutTitle = 1
    End Enum

    <ProgId("PowerPoint.Application")>
    Public Class Application
        ' False makes the stand-in fail as a machine without Office would (for tests only).
        Public Shared Installed As Boolean = True
        Public Visible As Boolean
        Public ActivePresentation As Presentation
        Public ReadOnly Presentations As New Presentations(Me)
        Public Sub New()
            If Not Installed Then Throw New COMException("PowerPoint is not installed.")
        End Sub
        ''' <summary>
        ''' Does nothing here, while PowerPoint's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        Private ReadOnly App As Application
        Public Sub New(ByVal app As Application)
            Me.App = app
        End Sub
        ''' <summary>
        ''' withWindow is ignored here; in PowerPoint it decides whether the new presentation opens
        ''' in a window.
        ''' </summary>
        Public Function Add(ByVal withWindow As Boolean) As Presentation
            App.ActivePresentation = New Presentation
            Return App.ActivePresentation
        End Function
    End Class

    Public Class Presentation
        Public ReadOnly PageSetup As New PageSetup
        Public ReadOnly Slides As New Slides(Me)
    End Class

    Public Class PageSetup
        Public SlideWidth, SlideHeight As Single
        Public FirstSlideNumber As Integer
        Public SlideOrientation As Office.Core.MsoOrientation
    End Class

    Public Class Slides
        Private ReadOnly Owner As Presentation
        Public Sub New(ByVal owner As Presentation)
            Me.Owner = owner
        End Sub
        ''' <summary>
        ''' Keeps no slide and returns nothing, whereas PowerPoint's Slides.Add inserts a slide and
        ''' returns it.
        ''' </summary>
        Public Sub Add(ByVal index As Integer, ByVal layout As PpSlideLayout)
            With Owner.PageSetup
                Console.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "Slide {0}: {1}, {2:0.0} x {3:0.0} points", index, layout, .SlideWidth, .SlideHeight))
            End With
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoOrientation
        msoOrientationHorizontal = 1
    End Enum
End Namespace

' Stand-in for the Windows shell's scripting object: a shortcut is written as text lines.
Namespace WScript
    <ProgId("WScript.Shell")>
    Public Class Shell
        Public Function CreateShortcut(ByVal path As String) As Shortcut
            Return New Shortcut With {.Path = path}
        End Function
    End Class

    Public Class Shortcut
        Public Path, TargetPath, IconLocation, WorkingDirectory As String
        Public Sub Save()
            Dim file = Path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            IO.File.WriteAllLines(file, {"TargetPath=" & TargetPath, "IconLocation=" & IconLocation, "WorkingDirectory=" & WorkingDirectory})
        End Sub
    End Class
End Namespace

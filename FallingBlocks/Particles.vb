Namespace Global.Particles

    ''' <summary>
    ''' A point, or a speed, in three dimensions.
    ''' </summary>
    Public Class Vector
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Class

    ''' <summary>
    ''' A set of particles that move by their speed each frame and fade out as they age.
    ''' </summary>
    Public Class ParticlesSystem

        Protected Class Particle
            Public Position As Vector
            Public Speed As Vector
            Public Color As Color
            Public Age As Integer
            Public Life As Integer
        End Class

        Protected _particles As New List(Of Particle)

        ''' <summary>
        ''' Moves every live particle one frame. Returns True while any particle is still alive.
        ''' </summary>
        Public Function Update() As Boolean
            Dim alive As Boolean = False
            For Each p As Particle In _particles
                If p.Age < p.Life Then
                    p.Position = New Vector(p.Position.X + p.Speed.X, p.Position.Y + p.Speed.Y, p.Position.Z + p.Speed.Z)
                    p.Age += 1
                    If p.Age < p.Life Then alive = True
                End If
            Next
            Return alive
        End Function

        ''' <summary>
        ''' Paints the live particles, each more transparent the older it is.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics)
            For Each p As Particle In _particles
                If p.Age < p.Life Then
                    Dim brush As New SolidBrush(Color.FromArgb(255 * (p.Life - p.Age) \ p.Life, p.Color))
                    g.FillEllipse(brush, p.Position.X - 1.5F, p.Position.Y - 1.5F, 3.0F, 3.0F)
                    brush.Dispose()
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A burst of particles flying outward from one point in one colour.
    ''' </summary>
    Public Class PSExplosion
        Inherits ParticlesSystem

        ' Shared, so that bursts started in the same instant still fly apart differently.
        Private Shared r As New Random

        Public Sub New(ByVal position As Vector, ByVal color As Color)
            For i As Integer = 0 To 29
                Dim angle As Double = r.NextDouble() * 2 * Math.PI
                Dim speed As Double = 0.5 + r.NextDouble() * 2.5
                Dim p As New Particle
                p.Position = New Vector(position.X, position.Y, position.Z)
                p.Speed = New Vector(CSng(Math.Cos(angle) * speed), CSng(Math.Sin(angle) * speed), 0)
                p.Color = color
                p.Life = 10 + r.Next(10)
                _particles.Add(p)
            Next
        End Sub
    End Class

End Namespace

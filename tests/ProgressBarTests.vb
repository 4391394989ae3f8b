''' <summary>
''' Checks that ProgressBar clamps its value, shows it as a percent in its first child control, and
''' keeps Maximum above zero.
''' </summary>
Public Class ProgressBarTests

    <Fact>
    Public Sub ValueIsClampedAndShownAsPercent()
        Using pb As New ProgressBar
            pb.Maximum = 200
            pb.Value = 50
            Assert.Equal("25%", pb.Controls(0).Text)
            pb.Value = 500
            Assert.Equal({200.0, "100%"}, {pb.Value, pb.Controls(0).Text})
            pb.Value = -5
            Assert.Equal({0.0, "0%"}, {pb.Value, pb.Controls(0).Text})
        End Using
    End Sub

    <Fact>
    Public Sub MaximumOfZeroOrLessIsOneAndRescalesValue()
        Using pb As New ProgressBar
            pb.Maximum = 0
            Assert.Equal(1.0, pb.Maximum)
            pb.Value = 1
            pb.Maximum = 4
            ' Maximum 0 became 1, so the value 1 survives the raise to 4 and shows 25%.
            Assert.Equal({1.0, "25%"}, {pb.Value, pb.Controls(0).Text})
            pb.Maximum = 0.5
            ' A maximum below the value pulls the value down to it.
            Assert.Equal({0.5, "100%"}, {pb.Value, pb.Controls(0).Text})
        End Using
    End Sub

End Class

Imports System.IO
Imports CreateAlignmentSamples
Imports Xunit

' Each test types lines into the host runner, which runs the plug-in's commands on a new drawing.
Public Class AlignmentCommandsTests
    Private Const Pline = "PLINE 0,0 100,0 200,50"
    Private Const Aligned = "Alignment Test_Alignment; site Site 1; layer 0; style Design Style; label set All Labels; vertices 0,0 100,0 200,50"

    Private Shared Function Typed(ParamArray lines As String()) As String
        Dim output As New StringWriter
        ' The lines are joined with line feeds, and once the reader runs out ReadLine returns
        ' Nothing, which ends the runner's loop so that Run returns.
        Console.SetIn(New StringReader(String.Join(vbLf, lines)))
        Console.SetOut(output)
        ' Run sets a new Database as the working one, so ids restart at 1 in every test.
        CadHost.Run(GetType(AlignmentCommands).Assembly)
        Return output.ToString()
    End Function

    <Fact>
    Public Sub CreatesAlignmentFromPickedPolylineAndErasesIt()
        Dim output = Typed(Pline, "PSCRALIGN", "1", "LIST")
        ' Ids run in creation order: the polyline is 1, the Design Style created when first needed
        ' is 2 and the alignment is 3.
        Assert.Contains("3 " & Aligned, output)
        Assert.DoesNotContain("1 Polyline", output)
    End Sub

    <Fact>
    Public Sub AlignmentRefusesCancelAndNonPolyline()
        ' Commands match ignoring case, and the empty pick cancels, so LIST still shows polyline
        ' 1; the last pick, 3, is an alignment rather than a polyline.
        Dim output = Typed(Pline, "pscralign", "", "LIST", "PSCRALIGN", "1", "PSCRALIGN", "3", "LIST")
        Assert.Contains("Exiting! Try Again !" & Environment.NewLine & "1 Polyline", output)
        Assert.Contains("Exception Message is  : ", output)
        ' Because the output ends on alignment 3, the refused pick added no object 4.
        Assert.EndsWith("3 " & Aligned & "; curves between tangents True; UseDesignSpeed False" & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub CreatesOffsetAlignmentFromPickedAlignment()
        Dim output = Typed(Pline, "PSCRALIGN", "1", "PSCROFFSET", "3", "LIST")
        ' The offset alignment takes id 4, and Create copies its site and layer from parent 3.
        Assert.Contains("4 Alignment Offset_Alignment; site Site 1; layer 0; style Design Style; parent 3; offset 10", output)
    End Sub

    <Fact>
    Public Sub OffsetRefusesCancelAndPolyline()
        Dim output = Typed(Pline, "PSCROFFSET", "", "PSCROFFSET", "1", "LIST")
        Assert.Contains("Exiting! Try Again !", output)
        Assert.Contains("Exception Message is  : ", output)
        Assert.DoesNotContain("Offset_Alignment", output)
    End Sub

    <Fact>
    Public Sub AddsDesignSpeedsToPickedAlignment()
        Dim output = Typed(Pline, "PSCRALIGN", "1", "PSDS", "3", "LIST")
        Assert.Contains(Aligned & "; curves between tangents True; design speed 60 at 0 (This is a Straightway); design speed 40 at 300 (Start of curve); " &
                        "design speed 70 at 501 (End of Curve and Starting of Straightway); UseDesignSpeed True", output)
    End Sub

    <Fact>
    Public Sub DesignSpeedsRefusePolyline()
        Dim output = Typed(Pline, "PSDS", "1", "LIST")
        Assert.Contains("Selected Entity was Not an Alignment! Try Again !", output)
        ' Because the output ends on the polyline, no object was added after it.
        Assert.EndsWith("1 Polyline 0,0 100,0 200,50" & Environment.NewLine, output)
    End Sub
End Class

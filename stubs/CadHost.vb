' Stands in for the CAD host: loads the plug-in, registers its <CommandMethod> commands and runs them as
' typed on standard input, beside the host's own PLINE and LIST.
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Module CadHost
    Sub Main(args As String())
        Run(Assembly.LoadFrom(args(0)))
    End Sub

    Public Sub Run(plugin As Assembly)
        Dim db As New Database
        HostApplicationServices.WorkingDatabase = db
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each t In plugin.GetExportedTypes()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                Dim attribute = m.GetCustomAttribute(Of CommandMethodAttribute)()
                If attribute IsNot Nothing Then commands(attribute.GlobalName) = m
            Next
        Next
        Dim line = Console.ReadLine()
        Do Until line Is Nothing
            Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then
            ElseIf commands.ContainsKey(words(0)) Then
                Dim m = commands(words(0))
                m.Invoke(Activator.CreateInstance(m.DeclaringType), Nothing)
                Console.WriteLine()
            ElseIf words(0).ToUpper() = "PLINE" Then
                ' PLINE here takes every vertex from the same typed line and prints the new
                ' object's id, unlike the host's PLINE, which prompts for each point.
                Console.WriteLine(db.Add(New Polyline With {.Vertices = words.Skip(1).ToArray()}).Value)
            ElseIf words(0).ToUpper() = "LIST" Then
                For Each o In db.Objects
                    Console.WriteLine($"{o.Key} {o.Value}")
                Next
            Else
                Console.WriteLine($"Unknown command: {words(0)}")
            End If
            line = Console.ReadLine()
        Loop
    End Sub
End Module

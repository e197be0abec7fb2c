Partial Public Module UserCode

    ' The project function net20sp1, run through Functions.Execute before each report is printed:
    ' True when the running .NET runtime is 2.0 SP1 (2.0.50727.1433) or later.
    Public Function net20sp1() As Boolean
        Return Environment.Version >= New Version(2, 0, 50727, 1433)
    End Function

End Module

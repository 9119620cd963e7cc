' Lets the test project reach the DAL's Friend members (ProcResult.Finalise, ParameterHelper.ParameterText).
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("ZALRONOR.Tests")>

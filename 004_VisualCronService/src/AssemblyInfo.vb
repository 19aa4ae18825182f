' The tests call the service's own modules (Main, XML, NextExecutionTime), which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VisualCronService.Tests")>

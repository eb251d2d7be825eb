' The tests read the frequency distribution that ModDataViewEditor computes.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DataViewEditor.Tests")>

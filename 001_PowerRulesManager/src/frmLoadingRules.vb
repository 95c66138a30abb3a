Option Strict Off
Option Explicit On

''' <summary>
''' Modeless progress window shown while rules are loaded or cleaned. The caller sets
''' ProgressBar1's range and value and lblLoadingRules' text ("Rule n of N"), refreshes it and
''' closes it.
''' </summary>
Public Class frmLoadingRules

End Class

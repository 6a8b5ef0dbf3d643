' Run scope: the current list (1) or every list in the profile (2).
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("7E99867C-B5E1-4939-A5B5-A6679A2734A5")> Public Enum enuListRunOptions

  enuCurrentList = 1
  enuAllListsInProfile = 2

End Enum

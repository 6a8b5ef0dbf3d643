' Group voting methods valued 1 to 3; 0 names none.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("0C4D8C2D-94C6-41B9-AE33-EAC66FA6FF52")> Public Enum enuGroupVotingMethod

  enuMajority = 1
  enuAll
  enuPercentage

End Enum

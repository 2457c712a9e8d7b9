' Declares four relation kinds (inside, outside, coincident and anti_coincident), which take the
' default values zero through three.
Imports System
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SolidComponents

  Public Enum TopologicalRelation
    inside
    outside
    coincident
    anti_coincident
  End Enum

End Namespace

' Add is 0 and Remove is 1, and the enum is visible only inside its own assembly.
Namespace Infrastructure
Friend Enum AddRemove
  Add = 0
  Remove
End Enum
End Namespace

' Declares an empty class and imports the Actipro docking products namespace.
Imports ActiproSoftware.Products.Docking


Class DockingStandardMdiWindow1

End Class

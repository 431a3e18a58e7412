// WPF's implicit usings leave out System.IO, and Magick.NET 14 keeps its factories in their own namespace.
global using System.IO;
global using ImageMagick.Factories;

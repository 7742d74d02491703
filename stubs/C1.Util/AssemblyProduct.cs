// Stand-in assembly attribute: the product name that the 3D chart designer reads from this library for its About captions.
[assembly: System.Reflection.AssemblyProduct("C1.Util")]

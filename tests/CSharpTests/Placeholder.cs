namespace CSharpTests { }

// Stand-in for the shell helper library TurboBrowser names only in using lines (ShellBasics and
// its Win7_Style_Nav_Arrows): no member of it is used, so it is empty.
namespace ShellBasics { }
namespace ShellBasics.Win7_Style_Nav_Arrows { }

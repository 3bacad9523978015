// Stand-in for the shell helper libraries TurboBrowser names only in using lines (ShellBasics,
// its Win7_Style_Nav_Arrows, DradeLor): no member of them is used, so they are empty.
namespace ShellBasics { }
namespace ShellBasics.Win7_Style_Nav_Arrows { }
namespace DradeLor { }

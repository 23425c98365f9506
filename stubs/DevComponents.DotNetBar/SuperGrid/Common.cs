// Stand-in for DotNetBar (DevComponents.DotNetBar.SuperGrid): a SuperGrid file that part 003 re-declared, held here so the type stands once.
namespace DevComponents.DotNetBar.SuperGrid
{
}

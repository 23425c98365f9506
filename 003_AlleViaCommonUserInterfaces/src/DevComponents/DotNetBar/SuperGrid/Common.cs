namespace DevComponents.DotNetBar.SuperGrid
{
}

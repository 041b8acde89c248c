namespace NSVATS
{
}

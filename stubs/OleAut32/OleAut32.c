/* Stand-in for Windows' OleAut32.dll: OleCreatePictureIndirect makes no picture here.
   Mono hands the NULL back to the add-in as Nothing. */
void *OleCreatePictureIndirect(void *desc, void *iid, int own)
{
    return 0;
}

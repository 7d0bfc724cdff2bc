/* Stand-in for the device's StorageMgrWrapper.dll, which mounts the Packages partition for
   writing and unmounts it again. Here /Packages is a plain folder: each call tells on stderr
   what it was asked and succeeds (0). */
#include <stdio.h>

int fnMountPackagePartition(void)
{
    fprintf(stderr, "StorageMgrWrapper: fnMountPackagePartition()\n");
    return 0;
}

int fnUnMountPackagePartition(void)
{
    fprintf(stderr, "StorageMgrWrapper: fnUnMountPackagePartition()\n");
    return 0;
}

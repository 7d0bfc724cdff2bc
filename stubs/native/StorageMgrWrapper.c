/* Stand-in for the device's StorageMgrWrapper.dll, which mounts the Packages partition for
   writing and unmounts it again. Here /Packages is a plain folder: each call tells on stderr
   what it was asked and succeeds (0), or fails (1) where the partition is mounted already, or
   not mounted. */
#include <stdio.h>

static int mounted = 0;

int fnMountPackagePartition(void)
{
    fprintf(stderr, "StorageMgrWrapper: fnMountPackagePartition()\n");
    if (mounted)
        return 1;
    mounted = 1;
    return 0;
}

int fnUnMountPackagePartition(void)
{
    fprintf(stderr, "StorageMgrWrapper: fnUnMountPackagePartition()\n");
    if (!mounted)
        return 1;
    mounted = 0;
    return 0;
}

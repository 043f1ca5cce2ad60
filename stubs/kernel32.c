/* Stand-in for kernel32's GetDiskFreeSpaceA, built as libkernel32.so where the OS is not Windows,
   for ClsDrive.GetClusterSize. Mono takes "E:\dir\f.txt" as one file name in the working directory,
   so the root "E:" is the folder "E:" there; the answer comes from statvfs of that folder, and 0
   (failure) where it does not exist. */
#include <limits.h>
#include <sys/statvfs.h>

static int clip(unsigned long long value)
{
    return value > INT_MAX ? INT_MAX : (int)value;
}

int GetDiskFreeSpaceA(const char *root, int *sectorsPerCluster, int *bytesPerSector,
                      int *freeClusters, int *totalClusters)
{
    struct statvfs st;
    if (root == 0 || statvfs(root, &st) != 0)
        return 0;
    *bytesPerSector = st.f_frsize < 512 ? (int)st.f_frsize : 512;
    *sectorsPerCluster = (int)(st.f_frsize / *bytesPerSector);
    *freeClusters = clip(st.f_bavail);
    *totalClusters = clip(st.f_blocks);
    return 1;
}

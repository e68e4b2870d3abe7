/* Stand-in for the two calls that PELROTOR makes to Windows' kernel32.dll, which can't be had
   here. A drive is a folder: the root path's backslashes are taken as slashes, so "E:\" is the
   folder "E:" in the current folder. Its serial is statvfs's f_fsid and its label is kept in the
   file .label at its root. stubs/setup builds it into bin/libkernel32.so, where Mono finds it. */
#include <stdio.h>
#include <string.h>
#include <sys/statvfs.h>

/* root followed by name, with slashes for backslashes */
static const char *unix_path(const char *root, const char *name, char *file, size_t size)
{
  snprintf(file, size, "%s%s", root, name);
  for (char *c = file; *c; c++)
    if (*c == '\\')
      *c = '/';
  return file;
}

int GetVolumeInformationA(const char *root, char *name, int nameSize, int *serial,
                          int *maxLength, int *flags, char *fsName, int fsNameSize)
{
  char file[4096];
  struct statvfs vfs;
  if (statvfs(unix_path(root, "", file, sizeof file), &vfs) != 0)
    return 0;
  *serial = (int) vfs.f_fsid;
  *maxLength = (int) vfs.f_namemax;
  *flags = 0;
  snprintf(fsName, fsNameSize, "%s", "stub");
  name[0] = '\0';
  FILE *f = fopen(unix_path(root, ".label", file, sizeof file), "r");
  if (f) {
    if (fgets(name, nameSize, f))
      name[strcspn(name, "\n")] = '\0';
    fclose(f);
  }
  return 1;
}

long SetVolumeLabelA(const char *root, const char *label)
{
  char file[4096];
  FILE *f = fopen(unix_path(root, ".label", file, sizeof file), "w");
  if (!f)
    return 0;
  fprintf(f, "%s\n", label);
  return fclose(f) == 0;
}

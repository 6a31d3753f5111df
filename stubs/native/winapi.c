/* Stand-in for the Windows DLL calls (kernel32, user32, shell32) that the program declares and that
   can't be had here. Mono reaches it through the dllmap entries in the assemblies' .config files.
   Paths arrive in Windows form: "\" is turned into "/". */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <unistd.h>
#include <spawn.h>
#include <sys/statvfs.h>

extern char **environ;

static void unix_path(const char *in, char *out, size_t size)
{
   size_t i;
   for (i = 0; in && in[i] && i + 1 < size; i++) out[i] = in[i] == '\\' ? '/' : in[i];
   out[i] = 0;
}

static char *trim(char *s)
{
   char *e;
   while (isspace((unsigned char)*s)) s++;
   e = s + strlen(s);
   while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
   return s;
}

/* Reads a key of a section of an INI file (names in any case); copies the value, or the default,
   into buffer and returns the count of characters copied. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *fallback,
                             char *buffer, int size, const char *file)
{
   static char line[65536];
   char path[4096], current[512] = "";
   const char *value = fallback ? fallback : "";
   FILE *f;
   int n;

   unix_path(file, path, sizeof path);
   if ((f = fopen(path, "r")) != NULL) {
      while (fgets(line, sizeof line, f)) {
         char *s = trim(line), *eq;
         if (*s == '[') {
            char *end = strchr(s, ']');
            if (end) { *end = 0; snprintf(current, sizeof current, "%s", s + 1); }
         } else if (*s != ';' && (eq = strchr(s, '=')) != NULL) {
            *eq = 0;
            if (!strcasecmp(current, section) && !strcasecmp(trim(s), key)) { value = trim(eq + 1); break; }
         }
      }
      fclose(f);
   }
   if (size <= 0) return 0;
   n = (int)strlen(value);
   if (n > size - 1) n = size - 1;
   memmove(buffer, value, n);
   buffer[n] = 0;
   return n;
}

/* There is no native scroll bar to report on. */
int GetScrollInfo(void *hwnd, int bar, void *info) { return 0; }

int GetDesktopWindow(void) { return 1; }

/* Starts the named file as a program (an .exe through mono): more than 32 when it started, 2 when
   it could not. */
int ShellExecuteA(void *hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show)
{
   char path[4096];
   char *argv[4];
   int argc = 0, len;
   pid_t pid;

   unix_path(file, path, sizeof path);
   if (access(path, F_OK) != 0) return 2;
   len = (int)strlen(path);
   if (len > 4 && !strcasecmp(path + len - 4, ".exe")) argv[argc++] = "mono";
   argv[argc++] = path;
   if (parameters && *parameters) argv[argc++] = (char *)parameters;
   argv[argc] = NULL;
   return posix_spawnp(&pid, argv[0], NULL, NULL, argv, environ) == 0 ? 33 : 2;
}

/* The serial number of the volume that holds root: the file system id. */
int GetVolumeInformationA(const char *root, char *name, int nameSize, unsigned int *serial,
                          unsigned int *maxLength, unsigned int *flags, char *fsName, int fsNameSize)
{
   char path[4096];
   struct statvfs st;

   unix_path(root, path, sizeof path);
   if (statvfs(path, &st) != 0) return 0;
   if (serial) *serial = (unsigned int)st.f_fsid;
   if (maxLength) *maxLength = (unsigned int)st.f_namemax;
   if (flags) *flags = 0;
   return 1;
}

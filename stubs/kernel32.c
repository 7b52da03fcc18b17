/* Stand-in for kernel32.dll's GetUserDefaultLCID: the locale ID of the user's locale, read from
   LC_ALL, then LC_NUMERIC, then LANG; invariant (0x007F) where none fits. */
#include <stdlib.h>
#include <string.h>

static const struct { const char *name; int lcid; } locales[] = {
    {"en_US", 0x0409}, {"en_GB", 0x0809}, {"de_DE", 0x0407}, {"de_CH", 0x0807}, {"fr_FR", 0x040C},
    {"it_IT", 0x0410}, {"es_ES", 0x0C0A}, {"nl_NL", 0x0413}, {"pt_BR", 0x0416}, {"ru_RU", 0x0419},
    {"pl_PL", 0x0415}, {"sv_SE", 0x041D}, {"ja_JP", 0x0411}, {"zh_CN", 0x0804}};

int GetUserDefaultLCID(void)
{
    const char *vars[] = {"LC_ALL", "LC_NUMERIC", "LANG"};
    for (int v = 0; v < 3; v++) {
        const char *value = getenv(vars[v]);
        if (value == NULL || *value == '\0')
            continue;
        for (size_t i = 0; i < sizeof locales / sizeof locales[0]; i++)
            if (strncmp(value, locales[i].name, 5) == 0)
                return locales[i].lcid;
        return 0x007F;
    }
    return 0x007F;
}

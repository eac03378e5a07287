/*
 * Stand-in for Windows' user32.dll, for running the library under Mono, which has none.
 * Built into libuser32.so beside a program's output, where Mono finds it for "user32.dll".
 * It exports only the calls that App.AutoComplete.NativeMethods declares. Window properties
 * and window longs are kept in small tables; every other call has no Win32 window behind it
 * here and answers as a call that does nothing.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef struct Entry {
    void *hwnd;
    char *name;
    int index;
    intptr_t value;
    struct Entry *next;
} Entry;

static Entry *props = NULL;
static Entry *longs = NULL;

static Entry **find(Entry **list, void *hwnd, const char *name, int index)
{
    for (; *list; list = &(*list)->next)
        if ((*list)->hwnd == hwnd && (*list)->index == index &&
            (name == NULL || strcmp((*list)->name, name) == 0))
            return list;
    return list;
}

static Entry *add(Entry **list, void *hwnd, const char *name, int index)
{
    Entry *e = calloc(1, sizeof(Entry));
    e->hwnd = hwnd;
    e->name = name ? strdup(name) : NULL;
    e->index = index;
    e->next = *list;
    *list = e;
    return e;
}

int SetProp(void *hwnd, const char *name, intptr_t data)
{
    Entry **e = find(&props, hwnd, name, 0);
    (*e ? *e : add(&props, hwnd, name, 0))->value = data;
    return 1;
}

intptr_t RemoveProp(void *hwnd, const char *name)
{
    Entry **e = find(&props, hwnd, name, 0);
    Entry *found = *e;
    intptr_t value;
    if (!found)
        return 0;
    value = found->value;
    *e = found->next;
    free(found->name);
    free(found);
    return value;
}

intptr_t GetWindowLong(void *hwnd, int index)
{
    Entry *e = *find(&longs, hwnd, NULL, index);
    return e ? e->value : 0;
}

int SetWindowLong(void *hwnd, int index, int value)
{
    Entry **e = find(&longs, hwnd, NULL, index);
    Entry *entry = *e ? *e : add(&longs, hwnd, NULL, index);
    int old = (int)entry->value;
    entry->value = value;
    return old;
}

intptr_t SendMessage(void *hwnd, int msg, intptr_t wparam, intptr_t lparam) { return 0; }
int PostMessage(void *hwnd, int msg, intptr_t wparam, intptr_t lparam) { return 1; }
int ShowWindow(void *hwnd, int cmd) { return 0; }
int ClientToScreen(void *hwnd, void *point) { return 0; }
int RedrawWindow(void *hwnd, void *rect, void *region, int flags) { return 1; }
int SetWindowPos(void *hwnd, void *after, int x, int y, int cx, int cy, int flags) { return 1; }
void *GetActiveWindow(void) { return NULL; }
int IsChild(void *parent, void *hwnd) { return 0; }
void *SetFocus(void *hwnd) { return NULL; }

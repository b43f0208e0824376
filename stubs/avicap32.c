/*
 * Stand-in for the webcam and its Video for Windows driver: avicap32.dll and user32's
 * SendMessageA, as Form1 declares and calls them. It is not the Windows library. Built into
 * libavicap32.so and reached as libuser32.so too. The frames are the image files of the folder
 * named by PIXELDANCE_CAMERA, taken in name order from the first on each connect; after the
 * last, the last stays. A frame is decoded by System.Drawing and put on the clipboard through
 * Mono's embedding API, inside the program's own process.
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/debug-helpers.h>

#define WM_CAP_DRIVER_CONNECT 0x40A
#define WM_CAP_DRIVER_DISCONNECT 0x40B
#define WM_CAP_EDIT_COPY 0x41E
#define WM_CAP_GRAB_FRAME 0x43C

static int next_frame;
static char frame[4096];

/* The camera's folder, or NULL when PIXELDANCE_CAMERA is unset or empty (no camera). */
static const char *camera(void)
{
    const char *folder = getenv("PIXELDANCE_CAMERA");

    return folder != NULL && *folder != '\0' ? folder : NULL;
}

static int not_hidden(const struct dirent *entry)
{
    return entry->d_name[0] != '.';
}

static int by_name(const struct dirent **a, const struct dirent **b)
{
    return strcmp((*a)->d_name, (*b)->d_name);
}

/* Puts the path of frame number index (the last one past the end) into frame; returns the count. */
static int find_frame(int index)
{
    const char *folder = camera();
    struct dirent **names;
    int count, i;

    if (folder == NULL)
        return 0;
    count = scandir(folder, &names, not_hidden, by_name);
    if (count <= 0)
        return 0;
    if (index >= count)
        index = count - 1;
    snprintf(frame, sizeof frame, "%s/%s", folder, names[index]->d_name);
    for (i = 0; i < count; i++)
        free(names[i]);
    free(names);
    return count;
}

static MonoObject *call(const char *assembly, const char *method, void **args)
{
    MonoMethodDesc *desc = mono_method_desc_new(method, 1);
    MonoMethod *found = mono_method_desc_search_in_image(desc, mono_image_loaded(assembly));
    MonoObject *error = NULL;
    MonoObject *result;

    mono_method_desc_free(desc);
    if (found == NULL)
        return NULL;
    result = mono_runtime_invoke(found, NULL, args, &error);
    return error == NULL ? result : NULL;
}

static int copy_frame(void)
{
    void *args[2];
    MonoObject *image;

    if (frame[0] == '\0')
        return 0;
    args[0] = mono_string_new(mono_domain_get(), frame);
    image = call("System.Drawing", "System.Drawing.Image:FromFile(string)", args);
    if (image == NULL)
        return 0;
    args[0] = mono_string_new(mono_domain_get(), "System.Drawing.Bitmap");
    args[1] = image;
    call("System.Windows.Forms", "System.Windows.Forms.Clipboard:SetData(string,object)", args);
    return 1;
}

int capGetDriverDescriptionA(short driver, char *name, int name_length, char *version, int version_length)
{
    if (driver != 0 || camera() == NULL)
        return 0;
    snprintf(name, name_length, "Stand-in camera");
    snprintf(version, version_length, "1.0");
    return 1;
}

int capCreateCaptureWindowA(const char *window_name, int style, int x, int y, int width, short height,
                            int parent, int id)
{
    return 1;
}

int SendMessageA(int window, int message, int wparam, int lparam)
{
    switch (message) {
    case WM_CAP_DRIVER_CONNECT:
        next_frame = 0;
        return find_frame(0) > 0;
    case WM_CAP_DRIVER_DISCONNECT:
        return 1;
    case WM_CAP_GRAB_FRAME:
        if (find_frame(next_frame) == 0)
            return 0;
        next_frame++;
        return 1;
    case WM_CAP_EDIT_COPY:
        return copy_frame();
    }
    return 0;
}

/*
 * Stand-in for user32's GetAsyncKeyState, written for this project.
 *
 * Functions.Key and Functions.KeyPrevious (src/Functions.vb) declare
 *     Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short
 * There is no user32 here; Mono maps "user32" to this libuser32.so (dllmap in the exe config)
 * and this library answers from the X server's keyboard state instead:
 *   - bit 15 (0x8000) is set while the key is held down;
 *   - bit 0 is set when the key was pressed since the previous call for that key.
 * Every call samples the whole keymap (XQueryKeymap) and remembers, per virtual key, any
 * press it sees (up in the previous sample, down in this one), so a key that is polled
 * rarely still reports a press that a call for another key saw. A press and release that
 * both fall between two calls cannot be seen by sampling and is not reported.
 * Without a display (XOpenDisplay(NULL) fails) every answer is 0.
 */
#include <stdint.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/keysym.h>

#define VK_COUNT 256
#define MAX_SYMS 3

/* Windows virtual key -> X keysyms that count as that key (any one down = down). */
typedef struct { int vk; KeySym syms[MAX_SYMS]; } vk_map_t;

static const vk_map_t vk_table[] = {
    {0x08, {XK_BackSpace}},
    {0x09, {XK_Tab, XK_ISO_Left_Tab}},
    {0x0C, {XK_Clear, XK_KP_Begin}},
    {0x0D, {XK_Return, XK_KP_Enter}},
    {0x10, {XK_Shift_L, XK_Shift_R}},       /* VK_SHIFT (Keys.ShiftKey) */
    {0x11, {XK_Control_L, XK_Control_R}},   /* VK_CONTROL (Keys.ControlKey) */
    {0x12, {XK_Alt_L, XK_Alt_R}},           /* VK_MENU */
    {0x13, {XK_Pause}},
    {0x14, {XK_Caps_Lock}},
    {0x1B, {XK_Escape}},
    {0x20, {XK_space}},
    {0x21, {XK_Prior, XK_KP_Prior}},        /* PageUp */
    {0x22, {XK_Next, XK_KP_Next}},          /* PageDown */
    {0x23, {XK_End, XK_KP_End}},
    {0x24, {XK_Home, XK_KP_Home}},
    {0x25, {XK_Left, XK_KP_Left}},
    {0x26, {XK_Up, XK_KP_Up}},
    {0x27, {XK_Right, XK_KP_Right}},
    {0x28, {XK_Down, XK_KP_Down}},
    {0x2C, {XK_Print}},
    {0x2D, {XK_Insert, XK_KP_Insert}},
    {0x2E, {XK_Delete, XK_KP_Delete}},
    {0x30, {XK_0}}, {0x31, {XK_1}}, {0x32, {XK_2}}, {0x33, {XK_3}}, {0x34, {XK_4}},
    {0x35, {XK_5}}, {0x36, {XK_6}}, {0x37, {XK_7}}, {0x38, {XK_8}}, {0x39, {XK_9}},
    {0x41, {XK_a}}, {0x42, {XK_b}}, {0x43, {XK_c}}, {0x44, {XK_d}}, {0x45, {XK_e}},
    {0x46, {XK_f}}, {0x47, {XK_g}}, {0x48, {XK_h}}, {0x49, {XK_i}}, {0x4A, {XK_j}},
    {0x4B, {XK_k}}, {0x4C, {XK_l}}, {0x4D, {XK_m}}, {0x4E, {XK_n}}, {0x4F, {XK_o}},
    {0x50, {XK_p}}, {0x51, {XK_q}}, {0x52, {XK_r}}, {0x53, {XK_s}}, {0x54, {XK_t}},
    {0x55, {XK_u}}, {0x56, {XK_v}}, {0x57, {XK_w}}, {0x58, {XK_x}}, {0x59, {XK_y}},
    {0x5A, {XK_z}},
    {0x5B, {XK_Super_L}},
    {0x5C, {XK_Super_R}},
    {0x5D, {XK_Menu}},
    {0x60, {XK_KP_0}}, {0x61, {XK_KP_1}}, {0x62, {XK_KP_2}}, {0x63, {XK_KP_3}},
    {0x64, {XK_KP_4}}, {0x65, {XK_KP_5}}, {0x66, {XK_KP_6}}, {0x67, {XK_KP_7}},
    {0x68, {XK_KP_8}}, {0x69, {XK_KP_9}},
    {0x6A, {XK_KP_Multiply}},
    {0x6B, {XK_KP_Add}},
    {0x6D, {XK_KP_Subtract}},
    {0x6E, {XK_KP_Decimal}},
    {0x6F, {XK_KP_Divide}},
    {0x70, {XK_F1}}, {0x71, {XK_F2}}, {0x72, {XK_F3}}, {0x73, {XK_F4}},
    {0x74, {XK_F5}}, {0x75, {XK_F6}}, {0x76, {XK_F7}}, {0x77, {XK_F8}},
    {0x78, {XK_F9}}, {0x79, {XK_F10}}, {0x7A, {XK_F11}}, {0x7B, {XK_F12}},
    {0x90, {XK_Num_Lock}},
    {0x91, {XK_Scroll_Lock}},
    {0xA0, {XK_Shift_L}},
    {0xA1, {XK_Shift_R}},
    {0xA2, {XK_Control_L}},
    {0xA3, {XK_Control_R}},
    {0xA4, {XK_Alt_L}},
    {0xA5, {XK_Alt_R}},
    {0xBA, {XK_semicolon}},
    {0xBB, {XK_equal}},
    {0xBC, {XK_comma}},
    {0xBD, {XK_minus}},
    {0xBE, {XK_period}},
    {0xBF, {XK_slash}},
    {0xC0, {XK_grave}},
    {0xDB, {XK_bracketleft}},
    {0xDC, {XK_backslash}},
    {0xDD, {XK_bracketright}},
    {0xDE, {XK_apostrophe}},
};
#define VK_TABLE_LEN ((int)(sizeof(vk_table) / sizeof(vk_table[0])))

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int opened;                       /* XOpenDisplay tried */
static Display *dpy;                     /* NULL: no display, answer 0 */
static KeyCode codes[VK_COUNT][MAX_SYMS];/* keycodes per virtual key, 0 = none */
static unsigned char was_down[VK_COUNT]; /* state in the previous sample */
static unsigned char pressed[VK_COUNT];  /* a press seen since the last call for this key */

static void open_display(void)
{
    opened = 1;
    dpy = XOpenDisplay(NULL);
    if (!dpy)
        return;
    for (int i = 0; i < VK_TABLE_LEN; i++)
        for (int j = 0; j < MAX_SYMS; j++)
            if (vk_table[i].syms[j] != NoSymbol)
                codes[vk_table[i].vk][j] = XKeysymToKeycode(dpy, vk_table[i].syms[j]);
}

static int code_down(const char keys[32], KeyCode kc)
{
    return kc != 0 && (keys[kc >> 3] & (1 << (kc & 7))) != 0;
}

int16_t GetAsyncKeyState(int32_t vKey)
{
    uint16_t result = 0;
    char keys[32];

    pthread_mutex_lock(&lock);
    if (!opened)
        open_display();
    if (dpy && XQueryKeymap(dpy, keys)) {
        for (int i = 0; i < VK_TABLE_LEN; i++) {
            int vk = vk_table[i].vk, down = 0;
            for (int j = 0; j < MAX_SYMS; j++)
                down |= code_down(keys, codes[vk][j]);
            if (down && !was_down[vk])
                pressed[vk] = 1;
            was_down[vk] = (unsigned char)down;
        }
        if (vKey >= 0 && vKey < VK_COUNT) {
            if (was_down[vKey])
                result |= 0x8000;
            if (pressed[vKey])
                result |= 0x0001;
            pressed[vKey] = 0;
        }
    }
    pthread_mutex_unlock(&lock);
    return (int16_t)result;
}

/* Stand-in for the capture card and its driver, AngeloRTV.DLL, which this machine lacks.
   It exports only the calls that SingleField makes. While a port captures, a thread makes a
   640 x 240 field of a moving picture about 30 times a second and hands it to the callback.
   Build: gcc -shared -fPIC -pthread -o stubs/AngeloRTV.DLL stubs/AngeloRTV.c */
#include <pthread.h>
#include <string.h>
#include <unistd.h>

#define PORTS 4
#define WIDTH 640
#define HEIGHT 240

typedef void (*CallBack)(void *VideoBufferaddress, short PortNo);

static struct Port {
    int open, start_field, capture_no;
    volatile int capturing;
    CallBack call_back;
    pthread_t thread;
    unsigned char buffer[WIDTH * HEIGHT * 3];
} ports[PORTS];

static struct Port *opened(short PortNo)
{
    return PortNo >= 0 && PortNo < PORTS && ports[PortNo].open ? &ports[PortNo] : NULL;
}

short AngeloRTV_Initial(short PortNo)
{
    if (PortNo < 0 || PortNo >= PORTS) return 1;
    ports[PortNo].open = 1;
    return 0;
}

short AngeloRTV_Close(short PortNo)
{
    struct Port *port = opened(PortNo);
    if (!port) return 1;
    port->open = 0;
    return 0;
}

short AngeloRTV_Capture_Config(short PortNo, int Start_Field)
{
    struct Port *port = opened(PortNo);
    if (!port) return 1;
    port->start_field = Start_Field;
    return 0;
}

short AngeloRTV_Set_Callback(short PortNo, CallBack Call_Back)
{
    struct Port *port = opened(PortNo);
    if (!port) return 1;
    port->call_back = Call_Back;
    return 0;
}

/* Each field holds the even (start field 0) or odd (1) lines of a 640 x 480 picture that moves
   with the frame counter, as 24-bit RGB in a Windows bitmap's byte order (blue, green, red). */
static void *capture(void *arg)
{
    struct Port *port = arg;
    for (unsigned frame = 0; port->capturing && (!port->capture_no || frame < (unsigned)port->capture_no); frame++) {
        for (int y = 0; y < HEIGHT; y++) {
            int line = 2 * y + port->start_field;
            for (int x = 0; x < WIDTH; x++) {
                unsigned char *pixel = port->buffer + (y * WIDTH + x) * 3;
                pixel[0] = frame;
                pixel[1] = line / 2;
                pixel[2] = ((x + line + frame * 8) / 4) & 127;
            }
        }
        if (port->call_back) port->call_back(port->buffer, (short)(port - ports));
        usleep(33000);
    }
    return NULL;
}

short AngeloRTV_Capture_Start(short PortNo, int CaptureNo)
{
    struct Port *port = opened(PortNo);
    if (!port || port->capturing) return 1;
    port->capture_no = CaptureNo;
    port->capturing = 1;
    if (pthread_create(&port->thread, NULL, capture, port) == 0) return 0;
    port->capturing = 0;
    return 1;
}

short AngeloRTV_Capture_Stop(short PortNo)
{
    struct Port *port = opened(PortNo);
    if (!port) return 1;
    if (port->capturing) {
        port->capturing = 0;
        pthread_join(port->thread, NULL);
    }
    return 0;
}

short AngeloRTV_Get_Frame(short PortNo, void **Start_Address, int *Width, int *Height, int *Size_byte)
{
    struct Port *port = opened(PortNo);
    if (!port) return 1;
    *Start_Address = port->buffer;
    *Width = WIDTH;
    *Height = HEIGHT;
    *Size_byte = sizeof port->buffer;
    return 0;
}

short AngeloRTV_Copy_Frame(short PortNo, unsigned char *Dest_Address, int Size_byte)
{
    struct Port *port = opened(PortNo);
    if (!port || Size_byte < 0 || Size_byte > (int)sizeof port->buffer) return 1;
    memcpy(Dest_Address, port->buffer, Size_byte);
    return 0;
}

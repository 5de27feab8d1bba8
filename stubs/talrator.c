/*
 * Stand-in for talrator.exe, the fiscal-printer driver that WelnoRix runs; the real driver and its
 * device cannot be had here. It answers the commands WelnoRix sends from a simulated device whose
 * data stand in echipament.txt beside this executable, and logs in the driver's format to
 * talrator.log beside it. The licence server cannot be had either: a trial licence is always refused.
 *
 *   talrator.exe -c status | -c AFISARE_LICENTA | -c LICENTA_TRIAL [-faraCloud]
 *   talrator.exe            runs as the resident driver until CTRL+C (SIGINT)
 */
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define MAX_DATE 200

static const char *AVERTISMENT_TRIAL_FARA_CLOUD =
    "Licenta trial ceruta din driver nu include TalraTor Cloud. Pentru Cloud, creeaza-ti un cont pe "
    "talrator.example si cere licenta de test din cont. O casa primeste o singura licenta trial, deci "
    "dupa trialul din driver nu mai poti cere unul cu Cloud.";

static char director[4096] = ".";
static char chei[MAX_DATE][512], valori[MAX_DATE][512];
static int numar_date;
static volatile sig_atomic_t oprire;

/* RFC 3339 time with the local offset, such as 2026-12-15T10:00:00+02:00. */
static void timp_rfc3339(char *buf, size_t n, const char *format)
{
    time_t t = time(NULL);
    struct tm tm;
    localtime_r(&t, &tm);
    strftime(buf, n, format, &tm);
    size_t l = strlen(buf);
    if (l >= 5 && (buf[l - 5] == '+' || buf[l - 5] == '-') && l + 1 < n) {
        memmove(buf + l - 1, buf + l - 2, 3);
        buf[l - 2] = ':';
    }
}

/* One log line in the driver's format, into talrator.log and, for errors, on stderr. */
static void jurnal(const char *nivel, const char *mesaj, const char *eroare)
{
    char timp[48], linie[1024], cale[4200];
    timp_rfc3339(timp, sizeof timp, "%Y-%m-%dT%H:%M:%S%z");
    if (eroare)
        snprintf(linie, sizeof linie, "%s %s %s error=\"%s\"\n", timp, nivel, mesaj, eroare);
    else
        snprintf(linie, sizeof linie, "%s %s %s\n", timp, nivel, mesaj);
    snprintf(cale, sizeof cale, "%s/talrator.log", director);
    FILE *f = fopen(cale, "a");
    if (f) {
        fputs(linie, f);
        fclose(f);
    }
    if (strcmp(nivel, "ERR") == 0)
        fputs(linie, stderr);
}

static int eroare(const char *mesaj, const char *detaliu)
{
    jurnal("ERR", mesaj, detaliu);
    return 1;
}

/* Reads echipament.txt: "cheie=valoare" lines; # starts a comment. Returns 0 when it is missing. */
static int citeste_date(void)
{
    char cale[4200], linie[512];
    snprintf(cale, sizeof cale, "%s/echipament.txt", director);
    FILE *f = fopen(cale, "r");
    if (!f)
        return 0;
    while (numar_date < MAX_DATE && fgets(linie, sizeof linie, f)) {
        linie[strcspn(linie, "\r\n")] = 0;
        char *egal = strchr(linie, '=');
        if (linie[0] == '#' || !egal)
            continue;
        *egal = 0;
        snprintf(chei[numar_date], sizeof chei[0], "%s", linie);
        snprintf(valori[numar_date], sizeof valori[0], "%s", egal + 1);
        numar_date++;
    }
    fclose(f);
    return 1;
}

/* Without its data the device does not answer: the driver's text on stdout, and the error. */
static int fara_echipament(const char *mesaj)
{
    puts("Echipamentul nu raspunde: nu exista comunicatie cu casa de marcat.");
    return eroare(mesaj, "echipamentul nu raspunde");
}

static const char *valoare(const char *cheie)
{
    for (int i = 0; i < numar_date; i++)
        if (strcmp(chei[i], cheie) == 0)
            return valori[i];
    return "";
}

static void avertisment(const char *mesaj)
{
    char timp[48];
    timp_rfc3339(timp, sizeof timp, "%Y-%m-%dT%H:%M:%S%z");
    printf("{\"msg\":\"%s\",\"time\":\"%s\",\"lvl\":\"warn\"}\n", mesaj, timp);
}

static void pozitii(const char *cheie)
{
    for (int i = 0, n = 1; i < numar_date; i++)
        if (strcmp(chei[i], cheie) == 0)
            printf("Pozitia %d: %s\n", n++, valori[i]);
}

static int status(void)
{
    if (!citeste_date())
        return fara_echipament("Comanda status a esuat");
    if (strcmp(valoare("lipsa_hartie"), "da") == 0)
        avertisment("Lipsa hartie! Va rugam schimbati rola! Urmatoarea incercare de tiparire va fi peste 5 secunde!");
    if (strcmp(valoare("capac_deschis"), "da") == 0)
        avertisment("Capacul este deschis! Urmatoarea incercare de tiparire va fi peste 5 secunde!");
    char data[32];
    timp_rfc3339(data, sizeof data, "%d.%m.%Y %H:%M:%S");
    puts("Informatii echipament");
    printf("Nume: %s\nNumar serial: %s\nNumar fiscal: %s\nCIF: %s\nMod ECR: %s\nFirmware revision: %s\n",
           valoare("nume"), valoare("numar_serial"), valoare("numar_fiscal"), valoare("cif"), valoare("mod_ecr"),
           valoare("firmware"));
    printf("Antet linia 1: %s\nAntet linia 2: %s\nViteza comunicatie: %s\nFiscalizat: %s\nData curenta: %s\n",
           valoare("antet_1"), valoare("antet_2"), valoare("viteza"), valoare("fiscalizat"), data);
    printf("Raport Z necesar: %s\n", valoare("raport_z_necesar"));
    pozitii("cota_tva");
    pozitii("unitate");
    printf("Versiune driver: 1.0.0 / stand-in\nTip licenta: %s\nData expirare: %s\nCloud inclus in licenta: %s\n",
           valoare("tip_licenta"), valoare("expirare_licenta"), valoare("cloud_licenta"));
    return 0;
}

static int afisare_licenta(void)
{
    if (!citeste_date())
        return fara_echipament("Comanda AFISARE_LICENTA a esuat");
    if (valoare("licenta")[0])
        puts(valoare("licenta"));
    else
        puts("Nu este configurata nicio licenta. Licenta se obtine de pe www.talrator.example");
    return 0;
}

static void la_ctrl_c(int semnal)
{
    (void)semnal;
    oprire = 1;
}

static int rezident(void)
{
    struct sigaction sa;
    memset(&sa, 0, sizeof sa);
    sa.sa_handler = la_ctrl_c;
    sigaction(SIGINT, &sa, NULL);
    jurnal("INF", "Driverul a pornit; CTRL+C il opreste", NULL);
    while (!oprire)
        pause();
    jurnal("INF", "Driverul s-a oprit la CTRL+C", NULL);
    return 0;
}

int main(int argc, char **argv)
{
    ssize_t l = readlink("/proc/self/exe", director, sizeof director - 1);
    if (l > 0) {
        director[l] = 0;
        *strrchr(director, '/') = 0;
    }
    const char *comanda = NULL;
    int fara_cloud = 0;
    for (int i = 1; i < argc; i++) {
        if (strcmp(argv[i], "-c") == 0 && i + 1 < argc)
            comanda = argv[++i];
        else if (strcmp(argv[i], "-faraCloud") == 0)
            fara_cloud = 1;
    }
    if (!comanda)
        return rezident();

    char mesaj[300];
    snprintf(mesaj, sizeof mesaj, "Comanda primita: %s%s", comanda, fara_cloud ? " -faraCloud" : "");
    jurnal("INF", mesaj, NULL);
    if (strcmp(comanda, "status") == 0)
        return status();
    if (strcmp(comanda, "AFISARE_LICENTA") == 0)
        return afisare_licenta();
    if (strcmp(comanda, "LICENTA_TRIAL") == 0) {
        if (fara_cloud)
            puts(AVERTISMENT_TRIAL_FARA_CLOUD);
        return eroare("Cererea licentei trial a fost refuzata", "serverul de licente nu poate fi contactat");
    }
    snprintf(mesaj, sizeof mesaj, "comanda %s nu este cunoscuta", comanda);
    return eroare("Comanda necunoscuta", mesaj);
}

// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the
// logical file system, its hidden and user drives, security levels and files on real folders.
#include "cndexlink.h"
#include <filesystem>
#include <fnmatch.h>
#include <sys/stat.h>
#include <unistd.h>

namespace fs = std::filesystem;

std::string u8(const char16_t* text) {
    std::string out;
    for (; text && *text; text++) {
        uint32_t c = *text;
        if (c >= 0xD800 && c < 0xDC00 && text[1] >= 0xDC00 && text[1] < 0xE000) c = 0x10000 + ((c - 0xD800) << 10) + (*++text - 0xDC00);
        if (c < 0x80) out += (char)c;
        else if (c < 0x800) { out += (char)(0xC0 | c >> 6); out += (char)(0x80 | (c & 0x3F)); }
        else if (c < 0x10000) { out += (char)(0xE0 | c >> 12); out += (char)(0x80 | (c >> 6 & 0x3F)); out += (char)(0x80 | (c & 0x3F)); }
        else { out += (char)(0xF0 | c >> 18); out += (char)(0x80 | (c >> 12 & 0x3F)); out += (char)(0x80 | (c >> 6 & 0x3F)); out += (char)(0x80 | (c & 0x3F)); }
    }
    return out;
}

void put_wtext(char16_t* dst, int size, const std::string& text) {
    std::u16string w;
    for (size_t i = 0; i < text.size();) {
        uint32_t c = (uint8_t)text[i];
        int extra = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        c &= extra ? 0x3F >> extra : 0x7F;
        for (i++; extra-- > 0 && i < text.size(); i++) c = c << 6 | ((uint8_t)text[i] & 0x3F);
        if (c >= 0x10000) { w += (char16_t)(0xD800 + ((c - 0x10000) >> 10)); w += (char16_t)(0xDC00 + ((c - 0x10000) & 0x3FF)); }
        else w += (char16_t)c;
    }
    int n = std::min<int>((int)w.size(), size - 1);
    memcpy(dst, w.data(), n * sizeof(char16_t));
    dst[n] = 0;
}

static std::string root_folder() {
    static std::string root;
    if (root.empty()) {
        const char* env = getenv("CNDEX_ROOT");
        root = env && *env ? env : (fs::temp_directory_path() / ("cndex-" + std::to_string(getpid()))).string();
        for (const char* d : HIDDEN_DRIVES) fs::create_directories(fs::path(root) / d);
    }
    return root;
}

std::string hidden_folder(int dir) {
    return (fs::path(root_folder()) / HIDDEN_DRIVES[dir]).string();
}

struct Drive { std::string name, path; int level; bool temporary; };
static std::vector<Drive> user_drives;

static std::string upper(std::string s) {
    for (char& ch : s) ch = (char)toupper((unsigned char)ch);
    return s;
}

// the hidden or user drive of that name, reachable at the level
static bool find_drive(const std::string& name, int level, Drive& found) {
    for (int d = 0; d < 4; d++)
        if (upper(name) == HIDDEN_DRIVES[d]) found = {HIDDEN_DRIVES[d], hidden_folder(d), cfg::HIDDEN_LEVELS[d], false};
    for (const Drive& d : user_drives)
        if (upper(name) == upper(d.name)) found = d;
    return !found.name.empty() && level <= found.level;
}

bool resolve_path(int level, const std::string& path, std::string& host) {
    size_t colon = path.find(':');
    Drive d;
    if (colon == std::string::npos || !find_drive(path.substr(0, colon), level, d)) return false;
    std::string rest = path.substr(colon + 1);
    for (char& ch : rest) if (ch == '\\') ch = '/';
    host = d.path + "/" + rest.substr(rest.find_first_not_of('/') == std::string::npos ? rest.size() : rest.find_first_not_of('/'));
    return true;
}

bool file_op(FileOp op, const std::string& from, const std::string& to, bool fail_if_exists) {
    std::error_code ec;
    switch (op) {
    case OP_MD: return fs::create_directory(from, ec);
    case OP_RD: return fs::is_directory(from, ec) && fs::remove(from, ec);
    case OP_DEL: return fs::is_regular_file(from, ec) && fs::remove(from, ec);
    case OP_COPY:
        return fs::is_regular_file(from, ec) && !(fail_if_exists && fs::exists(to, ec)) &&
               fs::copy_file(from, to, fs::copy_options::overwrite_existing, ec);
    case OP_REN: fs::rename(from, to, ec); return !ec;
    }
    return false;
}

// a session's drive path as a host path
#define HOST(var, path) std::string var; ARG(resolve_path(session_of(UserSession)->level, u8(path), var))

CNDEX_API SHORT LogFSSetSecurityLevel_C(SHORT UserSession, const uint8_t* Password, INT SecurityLevel, INT* pOldSecurityLevel, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(SecurityLevel >= 1 && SecurityLevel <= 6 && *Password && strcmp((const char*)Password, cfg::PASSWORDS[SecurityLevel]) == 0);
    *pOldSecurityLevel = session_of(UserSession)->level;
    session_of(UserSession)->level = SecurityLevel;
    OK();
}

CNDEX_API SHORT LogFSGetSecurityLevel_C(SHORT UserSession, INT* pSecurityLevel, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pSecurityLevel = session_of(UserSession)->level;
    OK();
}

CNDEX_API SHORT LogFSLongFileNames_C(SHORT UserSession, SHORT* pUseLongFileNames, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pUseLongFileNames = 1;
    OK();
}

// drops the temporary drives
CNDEX_API SHORT LogFSReloadDriveList_C(SHORT UserSession, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    std::vector<Drive> kept;
    for (const Drive& d : user_drives) if (!d.temporary) kept.push_back(d);
    user_drives = kept;
    OK();
}

CNDEX_API SHORT LogFSGetNumDrive_C(SHORT UserSession, SHORT* pNumHiddenDrive, SHORT* pNumUserDrive, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pNumHiddenDrive = 4;
    *pNumUserDrive = (SHORT)user_drives.size();
    OK();
}

// index counts from 0; the wrapper's StringBuilder holds 256 characters
CNDEX_API SHORT LogFSGetHiddenDriveList_C(SHORT UserSession, char16_t* DriveName, SHORT index, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(index >= 0 && index < 4);
    put_wtext(DriveName, 256, HIDDEN_DRIVES[index]);
    OK();
}

CNDEX_API SHORT LogFSGetDriveList_C(SHORT UserSession, char16_t* DriveName, SHORT index, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(index >= 0 && index < (int)user_drives.size());
    put_wtext(DriveName, 256, user_drives[index].name);
    OK();
}

CNDEX_API SHORT LogFSAddDrive_C(SHORT UserSession, const char16_t* DriveName, const char16_t* PathName, INT Temporary, INT SecurityLevel, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    Drive existing;
    std::string name = u8(DriveName);
    ARG(!name.empty() && name.find(':') == std::string::npos && !find_drive(name, 1, existing));
    ARG(fs::is_directory(u8(PathName)) && SecurityLevel >= 1 && SecurityLevel <= 6);
    user_drives.push_back({name, u8(PathName), SecurityLevel, Temporary != 0});
    OK();
}

CNDEX_API SHORT LogFSGetDrivePath_C(SHORT UserSession, const char16_t* DriveName, char16_t* PathName, INT SecurityLevel, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    Drive d;
    ARG(find_drive(u8(DriveName), SecurityLevel, d));
    put_wtext(PathName, 256, d.path);
    OK();
}

CNDEX_API SHORT LogFSRemoveDrive_C(SHORT UserSession, const char16_t* DriveName, INT SecurityLevel, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    for (size_t i = 0; i < user_drives.size(); i++)
        if (upper(user_drives[i].name) == upper(u8(DriveName)) && SecurityLevel <= user_drives[i].level) {
            user_drives.erase(user_drives.begin() + i);
            OK();
        }
    FAIL(ERR_INVALID_PARAMETER);
}

CNDEX_API SHORT LogFSCreateDir_C(SHORT UserSession, const char16_t* PathName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    ARG(file_op(OP_MD, host));
    OK();
}

// makes an empty file where none is
CNDEX_API SHORT LogFSCreateFile_C(SHORT UserSession, const char16_t* PathName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    FILE* f = fs::exists(host) ? nullptr : fopen(host.c_str(), "wb");
    ARG(f);
    fclose(f);
    OK();
}

CNDEX_API SHORT LogFSGetFileSize_C(SHORT UserSession, const char16_t* PathName, INT* pSize, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    ARG(fs::is_regular_file(host));
    *pSize = (INT)fs::file_size(host);
    OK();
}

// attributes kept: 0x10 folder, 0x01 read-only (the host's write bit)
enum { ATTR_READONLY = 0x01, ATTR_DIRECTORY = 0x10 };
static int attributes(const struct stat& st) {
    return (S_ISDIR(st.st_mode) ? ATTR_DIRECTORY : 0) | (st.st_mode & S_IWUSR ? 0 : ATTR_READONLY);
}

static bool set_read_only(const std::string& host, bool read_only) {
    struct stat st;
    if (stat(host.c_str(), &st) != 0) return false;
    return chmod(host.c_str(), read_only ? st.st_mode & ~(S_IWUSR | S_IWGRP | S_IWOTH) : st.st_mode | S_IWUSR) == 0;
}

CNDEX_API SHORT LogFSGetFileAttrib_C(SHORT UserSession, const char16_t* PathName, INT* pAttrib, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    struct stat st;
    ARG(stat(host.c_str(), &st) == 0);
    *pAttrib = attributes(st);
    OK();
}

CNDEX_API SHORT LogFSSetFileAttrib_C(SHORT UserSession, const char16_t* PathName, INT Attrib, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    ARG(set_read_only(host, Attrib & ATTR_READONLY));
    OK();
}

CNDEX_API SHORT LogFSChangeFileAttrib_C(SHORT UserSession, const char16_t* PathName, INT Add, INT Remove, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    struct stat st;
    ARG(stat(host.c_str(), &st) == 0);
    ARG(set_read_only(host, ((attributes(st) | Add) & ~Remove) & ATTR_READONLY));
    OK();
}

// ****************************************
// finding files
// ****************************************
struct FILE_FIND_DATA {
    uint32_t dwFileAttributes, dwLowDateCreationTime, dwHighDateCreationTime, dwLowDateLastAccessTime,
        dwHighDateLastAccessTime, dwLowDateLastWriteTime, dwHighDateLastWriteTime, nFileSizeHigh, nFileSizeLow;
    char16_t cFileName[260];
};
static_assert(sizeof(FILE_FIND_DATA) == 556, "FILE_FIND_DATA is 556 bytes");
static std::map<int, std::vector<FILE_FIND_DATA>> finders;
static int next_finder = 1;

static void filetime(const struct timespec& t, uint32_t* low, uint32_t* high) {
    uint64_t ft = ((uint64_t)t.tv_sec + 11644473600ULL) * 10000000ULL + t.tv_nsec / 100;
    *low = (uint32_t)ft;
    *high = (uint32_t)(ft >> 32);
}

CNDEX_API SHORT LogFSFindFirst_C8(SHORT UserSession, const char16_t* PathName, FILE_FIND_DATA* pFindData, INT* pHFinder, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    fs::path pattern(host);
    std::error_code ec;
    std::vector<std::string> names;
    for (const fs::directory_entry& e : fs::directory_iterator(pattern.parent_path(), ec))
        if (fnmatch(pattern.filename().c_str(), e.path().filename().c_str(), FNM_CASEFOLD) == 0) names.push_back(e.path().string());
    ARG(!ec && !names.empty());
    std::sort(names.begin(), names.end());
    std::vector<FILE_FIND_DATA> found;
    for (auto it = names.rbegin(); it != names.rend(); ++it) {
        struct stat st;
        if (stat(it->c_str(), &st) != 0) continue;
        FILE_FIND_DATA d = {};
        d.dwFileAttributes = attributes(st);
        filetime(st.st_ctim, &d.dwLowDateCreationTime, &d.dwHighDateCreationTime);
        filetime(st.st_atim, &d.dwLowDateLastAccessTime, &d.dwHighDateLastAccessTime);
        filetime(st.st_mtim, &d.dwLowDateLastWriteTime, &d.dwHighDateLastWriteTime);
        d.nFileSizeHigh = S_ISDIR(st.st_mode) ? 0 : (uint32_t)((uint64_t)st.st_size >> 32);
        d.nFileSizeLow = S_ISDIR(st.st_mode) ? 0 : (uint32_t)st.st_size;
        put_wtext(d.cFileName, 260, fs::path(*it).filename().string());
        found.push_back(d);
    }
    *pFindData = found.back();
    found.pop_back();
    finders[next_finder] = found;
    *pHFinder = next_finder++;
    OK();
}

// pFound is 1 with the next entry, 0 when there is none left
CNDEX_API SHORT LogFSFindNext_C8(SHORT UserSession, FILE_FIND_DATA* pFindData, INT hFinder, INT* pFound, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(finders.count(hFinder));
    std::vector<FILE_FIND_DATA>& left = finders[hFinder];
    *pFound = left.empty() ? 0 : 1;
    if (!left.empty()) {
        *pFindData = left.back();
        left.pop_back();
    }
    OK();
}

CNDEX_API SHORT LogFSFindClose_C(SHORT UserSession, INT hFinder, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(finders.erase(hFinder));
    OK();
}

// FileName, where given, names the file inside the folder PathName
CNDEX_API SHORT LogFSRemoveFile_C(SHORT UserSession, const char16_t* PathName, const char16_t* FileName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    std::string name = u8(FileName);
    ARG(file_op(OP_DEL, name.empty() ? host : host + "/" + name));
    OK();
}

CNDEX_API SHORT LogFSRemoveDir_C(SHORT UserSession, const char16_t* PathName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    ARG(file_op(OP_RD, host));
    OK();
}

CNDEX_API SHORT LogFSRename_C(SHORT UserSession, const char16_t* PathName, const char16_t* NewPathName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    HOST(dest, NewPathName);
    ARG(file_op(OP_REN, host, dest));
    OK();
}

CNDEX_API SHORT LogFSCopyFile_C(SHORT UserSession, const char16_t* PathName, const char16_t* NewPathName, INT FailIfExists, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    HOST(dest, NewPathName);
    ARG(file_op(OP_COPY, host, dest, FailIfExists != 0));
    OK();
}

// Command 0: files, folders and total bytes under a folder, up to ItemCounter of them
CNDEX_API SHORT LogFSGetInfo_C(SHORT UserSession, const char16_t* PathName, SHORT Command, INT ItemCounter, INT* pBuffer, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    HOST(host, PathName);
    ARG(Command == 0 && fs::is_directory(host));
    INT info[3] = {0, 0, 0};
    for (const fs::directory_entry& e : fs::recursive_directory_iterator(host)) {
        if (e.is_directory()) info[1]++;
        else {
            info[0]++;
            info[2] += (INT)e.file_size();
        }
    }
    for (int i = 0; i < ItemCounter && i < 3; i++) pBuffer[i] = info[i];
    OK();
}

// an empty target name is this PC (host paths); a name given to OpenSession_C is the controller
static bool target_path(const char16_t* target, const char16_t* path, std::string& host) {
    std::string name = u8(target);
    if (name.empty()) {
        host = u8(path);
        return true;
    }
    for (const Session& s : sessions)
        if (s.open && s.name == name) return resolve_path(s.level, u8(path), host);
    return false;
}

CNDEX_API SHORT LogFSTransferFileW_C(const char16_t* SourceTargetName, const char16_t* SourceFilePath, const char16_t* DestTargetName, const char16_t* DestFilePath, INT* pErrClass, INT* pErrNum) {
    std::string from, to;
    ARG(target_path(SourceTargetName, SourceFilePath, from) && target_path(DestTargetName, DestFilePath, to));
    ARG(file_op(OP_COPY, from, to));
    OK();
}

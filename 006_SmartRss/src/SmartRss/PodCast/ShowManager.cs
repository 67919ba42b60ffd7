/*
 * Keeps the list of podcast shows to download, saves it to PodcastShows.xml, and runs a background
 * watch thread that starts downloads. The constructor loads the list, normalises leftover states,
 * creates a dormant timer, and starts the watch loop. The loop waits on an auto-reset event. That
 * event is set by the timer, by each finished ShowFetcher thread, by adding or restarting a show,
 * and by PauseAllJobs. Each ShowFetcher downloads one show on its own thread, resuming from the
 * partial file on disk, and retries up to a configured count. Shows move between states through
 * calls from UI code, the watch loop and fetcher threads, all of which work on the same shared
 * objects. The show list, config, counters and flags are static, so they are shared by every
 * ShowManager.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Threading;
using System.IO;
using System.Resources;
using OpenNETCF.Windows.Forms;

namespace SmartRss.PodCast {
    public class ShowManager {
        // 播客剧目列表
        protected static PodcastShowCollection _shows;
        // 配置参数
        protected static SmartRssConfig _config;
        /// <summary>
        /// Looked up with keys of the form name + "." + language, falling back to built-in English
        /// text when a key is missing.
        /// </summary>
        protected static ResourceManager _resManager;
        // 下载线程个数
        protected static int _downloadJobCnt;
        // 线程是否监控状态标志
        protected static bool _watching;
        // 线程事件
        protected AutoResetEvent _watchingEvent;
        // 定时器，用于awake监控线程
        protected Timer _timer = null;
        // 定时器周期
        private long _timerPeriod = 30000;

        // 构造函数
        public ShowManager(SmartRssConfig pConfig, ResourceManager pResManager) {
            // These are stored in static fields, so the static PlayShow and every other instance
            // see this configuration.
            _config = pConfig;
            _resManager = pResManager;
            PodcastShowsFromFile();
            // 上次程序运行终止时，播客剧照可能处于下载状态。
            // 设置状态Paused，便于继续下载，但是要视情而定
            for (int i = 0; i < _shows.Count; i++) {
                // Paused shows are requeued only when resuming at startup is enabled; otherwise
                // they stay Paused. Stopping and UnKnown go through StopShow. Because these are
                // not Downloading, they become Stopped, and the list is saved each time.
                if (_shows[i].State == PodcastShowState.Paused
                    && _config.ResumeDownloadOnStartup == true) {
                    // 继续下载
                    _shows[i].State = PodcastShowState.Waiting;
                    // The old error text is cleared so the list no longer shows why the earlier
                    // attempt ended.
                    _shows[i].ErrMsg = "";
                } else if (_shows[i].State == PodcastShowState.Stopping) {
                    this.StopShow(_shows[i]);
                } else if (_shows[i].State == PodcastShowState.UnKnown) {
                    this.StopShow(_shows[i]);
                }
            }
            // The event starts unsignalled, so the first pass of the watch loop runs at once and
            // then blocks until something calls Set.
            _watchingEvent = new AutoResetEvent(false);
            // 定时器的回调函数
            TimerCallback tm = new TimerCallback(WakeupWatchingThread);
            // 创建定时器
            _timer = new Timer(tm, null, -1, _timerPeriod);
            // The timer was created with due time -1 (infinite), so it stays idle until WatchLoop
            // arms it with Change.
            StartWatchingLoop();
        }

        // 属性
        public PodcastShowCollection Shows   {
            get { return _shows; }
            set { _shows = value; }
        }

        public bool Watching    {
            // Setting this to false makes WatchLoop leave its loop on its next wake-up.
            get { return _watching; }
            set { _watching = value; }
        }

        public int DownloadJobCnt   {
            get { return _downloadJobCnt; }
            set { _downloadJobCnt = value; }
        }

        public SmartRssConfig Config  {
            get { return _config; }
            set { _config = value; }
        }

        public ResourceManager ResManager   {
            get { return _resManager; }
            set { _resManager = value; }
        }

        // 开始监控线程
        private void StartWatchingLoop() {
            // The guard reads a static flag, so a second ShowManager will not start another loop
            // while one is running.
            lock (this) {
                if (_watching) {
                    return;
                }
                _watching = true;
                // 启动线程
                Thread lWatchLoopThread = new Thread(new ThreadStart(this.WatchLoop));
                // The watch thread runs at below-normal priority, and so does each download thread
                // it starts.
                lWatchLoopThread.Priority = ThreadPriority.BelowNormal;
                lWatchLoopThread.Start();
            }
        }

        // 唤醒监控线程，检查是否有下载需要启动
        private void WakeupWatchingThread() {
            // Releases one WaitOne in WatchLoop. An auto-reset event stays set until consumed, so
            // a wake-up sent while the loop is busy is not lost.
            _watchingEvent.Set();
        }

        // 定时器的回调函数
        private void WakeupWatchingThread(Object dummy) {
            // This overload matches the TimerCallback signature; the state argument is unused.
            _watchingEvent.Set();
        }

        // 将剧目对象列表写到文件
        private void PodcastShowsToFile() {
            lock (this) {
                // Passing false overwrites the file, so the saved list always mirrors the whole
                // in-memory list.
                StreamWriter sw = new StreamWriter(_config.DataPath + "\\PodcastShows.xml", false, System.Text.Encoding.UTF8);
                sw.Write("<?xml version=\"1.0\" ?>");
                sw.Write("<podcastShows>");
                for (int i = 0; i < _shows.Count; i++) {
                    // Each show is serialised by Helper and written one after another inside a
                    // single podcastShows root element.
                    sw.Write(Helper.PodcastShowToXmlString(_shows[i]));
                }
                sw.Write("</podcastShows>");
                sw.Close();
            }
        }

        // 从文件读取剧目列表
        private void PodcastShowsFromFile() {
            lock (this) {
                if (_shows != null) {
                    // An existing collection is emptied in place rather than replaced.
                    _shows.List.Clear();
                }
                else {
                    _shows = new PodcastShowCollection();
                }
                // 解析xml
                System.Xml.XmlTextReader xmlReader = null;
                PodcastShow show;
                try {
                    xmlReader = new System.Xml.XmlTextReader(_config.DataPath + "\\PodcastShows.xml");
                    // With no resolver, the reader fetches no external DTDs or entities referenced
                    // by the file.
                    xmlReader.XmlResolver = null;
                    while (!xmlReader.EOF) {
                        xmlReader.Read();
                        switch (xmlReader.LocalName) {
                            // On each podcastShow element, the inner loop reads child elements
                            // into a new show until the matching end tag. Anything outside
                            // podcastShow elements is skipped.
                            case "podcastShow":
                                // 创建show对象
                                show = new PodcastShow();
                                // 读取show的各个字段
                                while (!xmlReader.EOF) {
                                    xmlReader.Read();
                                    // The show is added only when its end tag is reached, so a
                                    // file cut off mid-element loses that last show.
                                    if (xmlReader.LocalName == "podcastShow"
                                        && xmlReader.NodeType == System.Xml.XmlNodeType.EndElement) {
                                        // 将新创建的show加入列表
                                        _shows.Add(show);
                                        break;
                                    }
                                    switch (xmlReader.LocalName) {
                                        case "title":
                                            // Title and error text were stored HTML-encoded and
                                            // the URL URL-encoded, so they are decoded back here.
                                            show.Title = HttpUtility.HtmlDecode(xmlReader.ReadString());
                                            break;
                                        case "url":
                                            show.Url = HttpUtility.UrlDecode(xmlReader.ReadString());
                                            break;
                                        case "length":
                                            show.Length = Int64.Parse(xmlReader.ReadString());
                                            break;
                                        case "downloadedLength":
                                            show.DownloadedLength = Int64.Parse(xmlReader.ReadString());
                                            break;
                                        case "state":
                                            // The state is stored as its integer value and cast
                                            // back to the enum.
                                            show.State = (PodcastShowState)Int32.Parse(xmlReader.ReadString());
                                            break;
                                        case "errMsg":
                                            show.ErrMsg = HttpUtility.HtmlDecode(xmlReader.ReadString());
                                            break;
                                        case "showDate":
                                            show.ShowDate = Helper.ParseDateTime(xmlReader.ReadString());
                                            break;
                                    }
                                }
                                break;
                        }
                    }
                }
                catch {
                    // Any failure replaces the list with an empty one and drops shows already
                    // parsed. Failures include a missing file, malformed XML or a number that will
                    // not parse.
                    _shows = new PodcastShowCollection();
                }
                finally {
                    if (xmlReader != null) {
                        xmlReader.Close();
                    }
                }
            }
        }

        public PodcastShow FindShowByUrl(string url) {
            // This is a linear search by exact, case-sensitive URL. It returns the first match, or
            // null when none matches.
            for (int i = 0; i < _shows.Count; i++) {
                if (_shows[i].Url == url) {
                    return _shows[i];
                }
            }
            return null;
        }

        private void RemoveByUrl(string url) {
            lock (this) {
                // Only the first show with the URL is removed.
                for (int i = 0; i < _shows.Count; i++) {
                    if (_shows[i].Url == url) {
                        _shows.RemoveAt(i);
                        return;
                    }
                }
            }
        }

        private void IncreaseJobCnt() {
            lock (this) {
                // Fetcher threads decrement this counter while the watch thread increments it, so
                // both sides take the same lock.
                _downloadJobCnt++;
            }
        }

        private void DecreaseJobCnt() {
            lock (this) {
                // Runs from each fetcher's finally block, so every started download gives back its
                // slot whether it succeeded or failed.
                _downloadJobCnt--;
            }
        }

        // 监视线程过程，启动线程下载文件
        private void WatchLoop() {
            // Each pass either fails all active work on low storage, or starts Waiting shows up to
            // the job limit. It then sets the timer and sleeps until woken.
            while (_watching) {
                // Set to true when a retry is due later, which keeps the timer running even with
                // no active jobs.
                bool needCheck = false;
                // 存储卡剩余空间
                long fsp = WinApi.GetFreeStorageSpace(_config.PodcastDataPath);
                // 如果存储卡剩余空间小于警告界限，则停止所有下载
                if (fsp < _config.LowSpaceWarningLevel * 1048576) {
                    // 退出所有线程
                    for (int i = 0; i < _shows.List.Count; i++) {
                        // The warning level is multiplied by 1048576 before comparing, so a level
                        // of 5 gives a threshold of 5,242,880. Running fetchers see the state
                        // leave Downloading and stop after their current chunk.
                        if (_shows[i].State == PodcastShowState.Downloading
                            || _shows[i].State == PodcastShowState.Waiting) {
                            _shows[i].State = PodcastShowState.Failed;
                            // This text is appended after the show title, which is why the
                            // fallback starts with " - ".
                            _shows[i].ErrMsg = Helper.GetLocalizedString("msgLowStorage", _config.Lang, " - Low storage space.", _resManager);
                        }
                    }
                    // 执行报警
                    try {
                        string msg = "Low disk space, all downloads stopped.";
                        msg = Helper.GetLocalizedString("msgLowDiskSpace", _config.Lang, msg, _resManager);
                        string title = "SmartRss";
                        // Failures to show the notification are ignored, so the loop goes on.
                        UserNotifications.NotifyDialog(title, msg, DateTime.Now.AddSeconds(2));
                    }
                    catch {
                    }
                }
                else if (_downloadJobCnt < _config.MaxDownloadJob) {
                    // 启动线程下载show
                    needCheck = false;
                    // The job count is checked again for each show, so starts stop at the limit.
                    // Example: with MaxDownloadJob 2 and one job running, only the first Waiting
                    // show found is started this pass.
                    for (int i = 0; i < _shows.List.Count; i++) {
                        if (_shows[i].State == PodcastShowState.Waiting
                            && _downloadJobCnt < _config.MaxDownloadJob) {
                            if (_shows[i].ReTry == false) {
                                // The counter is raised before the thread starts, so the limit
                                // check on the next show already counts it.
                                IncreaseJobCnt();
                                ShowFetcher pf = new ShowFetcher(_shows[i], this);
                                Thread thread = new Thread(new ThreadStart(pf.downloadProc));
                                thread.Priority = ThreadPriority.BelowNormal;
                                thread.Start();
                            }
                            else {
                                // 失败后重试
                                TimeSpan ts = DateTime.Now - _shows[i].FailedTime;
                                // This is the number of seconds past the retry wait. Example:
                                // ReTryWait 60 and a failure 45 s ago give wt = -15, so the show
                                // is not started yet.
                                int wt = (int)(ts.TotalSeconds - _config.ReTryWait);
                                if (wt >= 0) {
                                    IncreaseJobCnt();
                                    ShowFetcher pf = new ShowFetcher(_shows[i], this);
                                    Thread thread = new Thread(new ThreadStart(pf.downloadProc));
                                    thread.Priority = ThreadPriority.BelowNormal;
                                    thread.Start();
                                }
                                else {
                                    // 仍需要接着检查是否有需要做重试下载的剧目
                                    needCheck = true;
                                    // 并确保计时器的设置正确
                                    if (Math.Abs(wt * 1000) < _timerPeriod) {
                                        // The timer period shrinks to the nearest pending retry.
                                        // In the example above, 15000 ms is below 30000, so the
                                        // loop wakes in 15 s. Only shorter waits replace the
                                        // period.
                                        _timerPeriod = Math.Abs(wt * 1000);
                                    }
                                }
                            }
                        }
                    }
                    // 如果监控函数退出时，不再需要做检查，则计时器重置
                    if (needCheck == false) {
                        // With no retries pending, the period returns to its 30-second default.
                        _timerPeriod = 30000;
                    }
                }
                // 如果监控函数退出时，不再需要做检查，则停止计时器
                if (_downloadJobCnt == 0 && needCheck == false) {
                    // With nothing running and no retry pending, the timer is disabled. Only an
                    // explicit wake-up then restarts the loop.
                    _timer.Change(-1, -1);
                }
                else {
                    // Otherwise the timer fires repeatedly, so the loop keeps rechecking for
                    // finished jobs and due retries.
                    _timer.Change(_timerPeriod, _timerPeriod);
                }
                // Blocks until the timer fires, a fetcher finishes, a show is added or restarted,
                // or PauseAllJobs clears the flag.
                _watchingEvent.WaitOne();
            }
            // 释放掉计时器
            _timer.Dispose();
            // The timer is released only after the loop has ended.
            _timer = null;
        }

        // 是否能够下载剧目对象的文件
        public bool CanShowBeDownloaded(PodcastShow pShow) {
            if (pShow == null) {
                return false;
            }
            // A show can be added only when no listed show has the same URL, so each URL is
            // downloaded once.
            for (int i = 0; i < _shows.Count; i++) {
                if (_shows[i].Url == pShow.Url) {
                    return false;
                }
            }
            return true;
        }

        // 是否能够播放剧目对象的文件
        public bool CanShowBePlayed(PodcastShow pShow) {
            if (pShow == null) {
                return false;
            }
            if (pShow.State == PodcastShowState.Completed) {
                return true;
            }
            return false;
        }

        // 是否能够开始下载任务
        public bool CanDownloadJobBeStarted(PodcastShow pShow) {
            if (pShow == null) {
                return false;
            }
            // Only shows that are not queued, running or finished can be started again.
            if (pShow.State == PodcastShowState.UnKnown
                || pShow.State == PodcastShowState.Stopped
                || pShow.State == PodcastShowState.Paused
                || pShow.State == PodcastShowState.Failed) {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true as soon as any listed show could be started.
        /// </summary>
        public bool CanAnyDownloadJobBeStarted() {
            for (int i = 0; i < _shows.Count; i++) {
                if (this.CanDownloadJobBeStarted(_shows[i])) {
                    return true;
                }
            }
            return false;
        }

        // 是否能够停止剧目下载
        public bool CanShowBeStopped(PodcastShow pShow) {
            if (pShow == null) {
                return false;
            }
            // Paused counts as stoppable as well as running and queued shows.
            if (pShow.State == PodcastShowState.Downloading
                || pShow.State == PodcastShowState.Waiting
                || pShow.State == PodcastShowState.Paused) {
                return true;
            }
            return false;
        }

        public bool CanAnyShowBeStopped() {
            for (int i = 0; i < _shows.Count; i++) {
                if (this.CanShowBeStopped(_shows[i])) {
                    return true;
                }
            }
            return false;
        }

        // 是否能够删除剧目
        public bool CanShowBeDeleted(PodcastShow pShow) {
            if (pShow == null) {
                return false;
            }
            // Running, queued or stopped shows cannot be deleted through this check.
            if (pShow.State == PodcastShowState.Completed
                || pShow.State == PodcastShowState.Failed
                || pShow.State == PodcastShowState.UnKnown) {
                return true;
            }
            return false;
        }

        // 获取item对应的剧目对象
        public PodcastShow FindShowByRssItem(Rss20Item pItem) {
            // Only enclosures with MIME type "audio/mpeg" count as podcasts; other items return
            // null here and in the methods below.
            if (pItem.Enclosure != null
                && pItem.Enclosure.Type == "audio/mpeg") {
                return this.FindShowByUrl(pItem.Enclosure.Url);
            }
            return null;
        }
        // 获取从item创建的剧目对象
        public static PodcastShow CreateNewShowFromRssItem(Rss20Item pItem) {
            // The new show is not added to the list; the caller decides what to do with it.
            if (pItem.Enclosure != null
                && pItem.Enclosure.Type == "audio/mpeg") {
                PodcastShow pShow = new PodcastShow();
                pShow.Title = pItem.Title;
                pShow.ShowDate = pItem.PubDate;
                pShow.Length = pItem.Enclosure.Length;
                pShow.Url = pItem.Enclosure.Url;
                return pShow;
            }
            return null;
        }

        public bool DoesItemContainPodcast(Rss20Item pItem) {
            if (pItem.Enclosure != null
                && pItem.Enclosure.Type == "audio/mpeg") {
                return true;
            }
            return false;
        }

        // 播放剧目文件
        public static void PlayShow(PodcastShow pShow) {
            if (pShow == null) {
                return;
            }
            // Reads the static config, so a ShowManager must have been constructed before this is
            // called.
            string fileName = _config.PodcastDataPath + "\\" + pShow.FileName;
            if (System.IO.File.Exists(fileName)) {
                // Uses the configured player if one is set, otherwise the shell's default handler
                // for the file type.
                if (_config.UsePlayer) {
                    WinApi.ShellExecFile(_config.PlayerName, fileName);
                }
                else {
                    WinApi.ShellExecFile(fileName);
                }
            }
            else {
                string msg = "Error: " + fileName + " cannot be found.";
                Helper.ErrorMsg(msg, "SmartRss");
            }
        }

        // 将剧目加入列表
        public void AddShowToDownloadList(PodcastShow show) {
            // Queued shows start with a cleared error and a Waiting state, which is what WatchLoop
            // picks up.
            show.State = PodcastShowState.Waiting;
            show.ErrMsg = "";
            _shows.Add(show);
            _shows.Sort();
            // The list is saved before the watch thread is woken.
            this.PodcastShowsToFile();
            this.WakeupWatchingThread();
        }

        // 开始下载列表中的剧目
        public void StartDownloadShow(PodcastShow show) {
            // For a show already in the list; only its state changes, so no re-sort is needed.
            show.State = PodcastShowState.Waiting;
            show.ErrMsg = "";
            this.PodcastShowsToFile();
            this.WakeupWatchingThread();
        }


        // 将Item对应的剧目加入列表
        public void AddShowToDownloadListFromRssItem(Rss20Item pItem) {
            // Builds the same show as CreateNewShowFromRssItem and queues it directly.
            if (pItem.Enclosure != null
                && pItem.Enclosure.Type == "audio/mpeg") {
                PodcastShow pShow = new PodcastShow();
                pShow.Title = pItem.Title;
                pShow.ShowDate = pItem.PubDate;
                pShow.Length = pItem.Enclosure.Length;
                pShow.Url = pItem.Enclosure.Url;
                AddShowToDownloadList(pShow);
            }
        }

        // 暂停所有下载作业
        public bool PauseAllJobs(bool forced) {
            // Returns true when shutdown may go on. With active downloads and forced false, the
            // user is asked first, and No returns false without changing anything.
            if (_downloadJobCnt > 0) {
                // 询问用户，决定是否继续
                string msg = "There are unfinished podcasting downloads, really want to exit?";
                string tmp = _resManager.GetString("msgUnFinishedJob." + _config.Lang);
                if (tmp != null) {
                    msg = tmp;
                }
                // Starting from Yes means a forced call skips the question.
                System.Windows.Forms.DialogResult dr = System.Windows.Forms.DialogResult.Yes;
                if (forced == false) {
                    dr = System.Windows.Forms.MessageBox.Show(
                        msg,
                        "SmartRss",
                        System.Windows.Forms.MessageBoxButtons.YesNo,
                        System.Windows.Forms.MessageBoxIcon.Question,
                        System.Windows.Forms.MessageBoxDefaultButton.Button1
                        );
                }
                if (dr == System.Windows.Forms.DialogResult.Yes) {
                    // 暂停所有下载作业
                    _watching = false;
                    this.WakeupWatchingThread();
                    // Gives pending window messages and the woken thread a chance to run before
                    // states are changed.
                    ApplicationEx.DoEvents();
                    for (int i = 0; i < _shows.Count; i++) {
                        PodcastShow pShow = _shows[i];
                        if (pShow.State == PodcastShowState.Downloading
                            || pShow.State == PodcastShowState.Waiting) {
                            // Active shows become Paused, so a later startup can requeue them when
                            // resuming is enabled. Their fetchers end after the current chunk
                            // because the state is no longer Downloading.
                            pShow.State = PodcastShowState.Paused;
                            pShow.ErrMsg = Helper.GetLocalizedString("msgShutDown", _config.Lang, "- SmartRss shut down.", _resManager);
                        }
                    }
                    this.PodcastShowsToFile();
                    ApplicationEx.DoEvents();
                    return true;
                }
                return false;
            }
            else {
                // With no jobs running, the loop is stopped without asking or saving.
                _watching = false;
                this.WakeupWatchingThread();
                ApplicationEx.DoEvents();
                return true;
            }
        }

        // 终止剧目下载线程
        public void StopShow(PodcastShow pShow) {
            // A running download is only flagged here. Its fetcher's loop ends, and its finally
            // block turns Stopping into Stopped and saves.
            if (pShow.State == PodcastShowState.Downloading) {
                // 让下载线程自己处理
                pShow.State = PodcastShowState.Stopping;
            }
            else {
                pShow.State = PodcastShowState.Stopped;
            }
            // The message is set in both cases and saved right away.
            pShow.ErrMsg = Helper.GetLocalizedString("msgStoppedByUser", _config.Lang, " - Stopped by user.", _resManager);
            this.PodcastShowsToFile();
        }

        // 删除剧目列表中的剧目，以及存储卡上的文件
        public void DeletePodcastAndFile(PodcastShow pShow, bool pNotifyOnError) {
            if (pShow == null) {
                return;
            }
            // The show is marked UnKnown and reset to zero bytes before it is removed, for any
            // code still holding a reference to it.
            pShow.State = PodcastShowState.UnKnown;
            pShow.DownloadedLength = 0;
            // The show leaves the list before the file is deleted, so it stays removed even if the
            // deletion fails.
            this.RemoveByUrl(pShow.Url);
            ApplicationEx.DoEvents();

            // The file path is built the same way as in PlayShow and the fetcher.
            string fileName = _config.PodcastDataPath + "\\" + pShow.FileName;
            try {
                if (File.Exists(fileName)) {
                    File.Delete(fileName);
                }
            }
            catch (Exception e) {
                // Deletion errors are shown only when asked for; the list is still saved
                // afterwards.
                if (pNotifyOnError) {
                    string msg = "Cannot delete file - " + fileName + ": " + e.Message;
                    string tmp = _resManager.GetString("msgCannotDelete." + _config.Lang);
                    if (tmp != null) {
                        msg = tmp + fileName + ": " + e.Message;
                    }
                    Helper.ErrorMsg(msg, "SmartRss");
                }
            }
            this.PodcastShowsToFile();
            ApplicationEx.DoEvents();
        }

        /// <summary>
        /// Removes the podcast attached to an RSS item, if one was queued. Shows not in the list
        /// are left alone.
        /// </summary>
        public void DeleteItemData(Rss20Item pItem) {
            // 删除剧目
            if (pItem.Enclosure != null
               && pItem.Enclosure.Type == "audio/mpeg") {
                // 查找show对应的下载文件
                PodcastShow pShow = this.FindShowByUrl(pItem.Enclosure.Url);
                if (pShow != null) {
                    // 如果正下载这个文件，先停止线程
                    if (pShow.State == PodcastShowState.Downloading
                        || pShow.State == PodcastShowState.Stopping) {
                        // A running or stopping fetcher still holds the file open. It is only
                        // marked Deleting here, and the fetcher's finally block deletes it once
                        // the streams are closed.
                        pShow.State = PodcastShowState.Deleting;
                        this.PodcastShowsToFile();
                    }
                    else {
                        // 删除文件并从剧目列表中删除show
                        DeletePodcastAndFile(pShow, false);
                    }
                }
            }
        }

        // 在单独线程中下载一个剧目的文件
        public class ShowFetcher {
            /// <summary>
            /// This show object is shared with the list and the UI. Its State is both written by
            /// this thread and polled by it to decide when to stop.
            /// </summary>
            PodcastShow _show;
            /// <summary>
            /// Static and set only by the first fetcher built, so every later fetcher reports to
            /// that first manager.
            /// </summary>
            static ShowManager _showManager;

            public ShowFetcher(PodcastShow show, ShowManager showManager) {
                _show = show;
                if (_showManager == null) {
                    _showManager = showManager;
                }
            }

            // 线程过程
            public void downloadProc() {
                // Runs on its own thread. It resumes or starts the download, updates the show's
                // state and error text, and always gives back its job slot and saves the list on
                // exit.
                FileStream writeStream = null;
                Stream readStream = null;
                HttpWebRequest req = null;
                HttpWebResponse rsp = null;
                // Data is read and written 1024 bytes at a time.
                byte[] buffer = new byte[1024];
                try {
                    int byteCount;
                    long startPos;
                    int flushCnt;
                    try {
                        // 打开一个文件流，在文件末尾续写
                        writeStream = new FileStream(
                            _showManager.Config.PodcastDataPath + "\\" + _show.FileName,
                            FileMode.Append,
                            FileAccess.Write
                            );
                        // 该文件已经下载的长度
                        startPos = writeStream.Length;
                        // Progress counts the bytes already on disk, so a resumed download
                        // continues from there.
                        _show.DownloadedLength = startPos;
                        // 设定状态
                        _show.State = PodcastShowState.Downloading;
                        _show.ErrMsg = "";
                        // 设置请求
                        req = (HttpWebRequest)WebRequest.Create(_show.Url);
                        // Each download uses its own connection rather than reusing one.
                        req.KeepAlive = false;
                        // 设置文件写入开始位置
                        if (startPos > 0) {
                            // Asks the server only for the bytes from the end of the partial file
                            // onward.
                            req.AddRange((int)startPos);
                        }
                        // 获取http应答
                        rsp = (HttpWebResponse)req.GetResponse();
                        // A server that ignores the range sends the whole file, which then
                        // replaces the part already on disk.
                        if (startPos > 0 && rsp.StatusCode != HttpStatusCode.PartialContent) {
                            writeStream.Close();
                            writeStream = new FileStream(_showManager.Config.PodcastDataPath + "\\" + _show.FileName, FileMode.Create, FileAccess.Write);
                            // Progress restarts at zero to match the recreated, empty file.
                            _show.DownloadedLength = 0;
                        }
                        // 获取http应答的响应流
                        readStream = rsp.GetResponseStream();
                        flushCnt = 0;
                        // 读下载的数据文件，并存储
                        while (_show.State == PodcastShowState.Downloading) {
                            // Read returns up to 1024 bytes; zero means the response has ended.
                            byteCount = readStream.Read(buffer, 0, buffer.Length);
                            if (byteCount == 0) {
                                // 该文件已经全部被下载
                                _show.State = PodcastShowState.Completed;
                                // The length becomes the byte count actually received, replacing
                                // the value taken from the feed.
                                _show.Length = _show.DownloadedLength;
                                // 下载完毕，弹出消息通知
                                string msg = " downloaded.";
                                if (_showManager.Config.SendAlert) {
                                    try {
                                        msg = Helper.GetLocalizedString("msgDownloadCompleted", _showManager.Config.Lang, msg, _showManager.ResManager);
                                        msg = _show.FileName + msg;
                                        string title = "SmartRss";
                                        UserNotifications.NotifyDialog(title, msg, DateTime.Now.AddSeconds(2));
                                    }
                                    catch {
                                    }
                                }
                            }
                            // On the final zero-length read, this adds nothing and writes nothing.
                            // The loop then exits because the state is Completed. A state set by
                            // another thread (Stopping, Deleting, Failed, Paused) also ends the
                            // loop after this chunk.
                            _show.DownloadedLength += byteCount;
                            writeStream.Write(buffer, 0, byteCount);
                            flushCnt++;
                            // 每隔20次写缓冲循环，实际上写了20k的数据，刷新一次,
                            // flush实际上是将数据写入磁盘，这样可以避免下载导致磁盘内存不足
                            // 而报错，
                            if (flushCnt == 20) {
                                flushCnt = 0;
                                writeStream.Flush();
                                // 每写完一次flush暂定10ms，让系统响应一下刷新及其他任务
                                Thread.Sleep(10);
                            }
                        } // end while 读下载的数据文件，并存储
                    }
                    catch (WebException we) {
                        // The server has no bytes past the file's end, so the file is whole
                        // already; only the server can tell, since the feed's length can be wrong.
                        if (we.Response != null && ((HttpWebResponse)we.Response).StatusCode == HttpStatusCode.RequestedRangeNotSatisfiable) {
                            _show.State = PodcastShowState.Completed;
                            _show.Length = _show.DownloadedLength;
                            // Returning here still runs the finally block, which frees the job
                            // slot and saves the list.
                            return;
                        }
                        // FailedTime drives the retry delay in WatchLoop. Example: with a
                        // configured ReTryCount of 3, the fourth failure makes the count 4. That
                        // exceeds the limit, so the count resets and the show gives up.
                        _show.FailedTime = DateTime.Now;
                        _show.ReTryCount++;
                        if (_show.ReTryCount > _showManager.Config.ReTryCount) {
                            _show.ReTryCount = 0;
                            _show.ReTry = false;
                            HttpWebResponse res = (HttpWebResponse)we.Response;
                            string msg = "Unknown WebException.";
                            if (res != null) {
                                msg = "Http error - " + res.StatusCode.ToString();
                            }
                            WebExceptionStatus s = we.Status;
                            // A connection failure leaves the show Paused, so it can be resumed
                            // later. Other HTTP errors mark it Failed. Without a response, the
                            // message is "Unknown WebException.".
                            if (s == WebExceptionStatus.ConnectFailure) {
                                _show.State = PodcastShowState.Paused;
                                _show.ErrMsg = " - " + msg;
                            }
                            else {
                                _show.State = PodcastShowState.Failed;
                                _show.ErrMsg = " - " + msg;
                            }
                        }
                        else {
                            // Waiting with ReTry set means WatchLoop restarts it only after
                            // ReTryWait seconds have passed since FailedTime.
                            _show.State = PodcastShowState.Waiting;
                            _show.ErrMsg = " - retry " + _show.ReTryCount.ToString()
                                + " in at least " + _showManager.Config.ReTryWait.ToString() + "s.";
                            _show.ReTry = true;
                        }
                    }
                    catch (Exception e) {
                        // Any other error, such as a file I/O failure, uses the same retry count,
                        // but ends as Failed rather than Paused.
                        _show.FailedTime = DateTime.Now;
                        _show.ReTryCount++;
                        if (_show.ReTryCount > _showManager.Config.ReTryCount) {
                            _show.ReTryCount = 0;
                            _show.ReTry = false;
                            _show.State = PodcastShowState.Failed;
                            _show.ErrMsg = " - " + e.Message;
                        }
                        else {
                            _show.State = PodcastShowState.Waiting;
                            _show.ErrMsg = " - retry " + _show.ReTryCount.ToString()
                                + " in at least " + _showManager.Config.ReTryWait.ToString() + "s.";
                            _show.ReTry = true;
                        }
                    }
                }
                finally {
                    // 减少工作计数
                    _showManager.DecreaseJobCnt();
                    // 信号工作线程
                    _showManager.WakeupWatchingThread();
                    // 关闭文件流
                    if (writeStream != null) {
                        // The job count was already lowered and the watcher woken, so another
                        // Waiting show can start while this thread cleans up.
                        writeStream.Close();
                    }
                    // 停止http连接
                    if (_show.State != PodcastShowState.Completed
                        && req != null) {
                        // The request is aborted unless the download completed, which releases a
                        // connection left partway through.
                        req.Abort();
                    }
                    // 关闭http应答流
                    if (readStream != null) {
                        readStream.Close();
                    }
                    // 如果用户发出终止请求，则终止
                    if (_show.State == PodcastShowState.Stopping) {
                        // A stop request ends as Stopped before the save, so the file records the
                        // final state.
                        _show.State = PodcastShowState.Stopped;
                    }
                    // 将所有节目信息存储
                    _showManager.PodcastShowsToFile();
                    // 如果正要求删除show，则做删除急需show及对应的文件
                    if (_show.State == PodcastShowState.Deleting) {
                        // Deletion runs last, after the file stream is closed.
                        // DeletePodcastAndFile removes the show, deletes its file and saves the
                        // list again.
                        _showManager.DeletePodcastAndFile(_show, false);
                    }
                }
            }
        } // 线程代理
    }
}

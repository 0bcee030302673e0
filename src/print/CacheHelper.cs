/*
 * A process-wide in-memory cache with absolute expiry, used by the receipt printers' duplicate
 * print guard: a key set with Set is returned by Get until its minutes have passed, then Get gives
 * null again.
 */
using System;
using System.Runtime.Caching;

namespace Print
{
    /// <summary>
    /// 缓存
    /// </summary>
    public static class CacheHelper
    {
        /// <summary>
        /// 取缓存，不存在或已过期返回null
        /// </summary>
        /// <param name="key">键</param>
        /// <returns></returns>
        public static object Get(string key)
        {
            return MemoryCache.Default.Get(key);
        }

        /// <summary>
        /// 写缓存
        /// </summary>
        /// <param name="key">键</param>
        /// <param name="value">值</param>
        /// <param name="minutes">有效分钟数</param>
        public static void Set(string key, object value, int minutes)
        {
            MemoryCache.Default.Set(key, value, DateTimeOffset.Now.AddMinutes(minutes));
        }
    }
}

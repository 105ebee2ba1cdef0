using System;

namespace Interfaces
{
    /// <summary>
    /// Operation run asynchronously, reporting its start and end through events.
    /// </summary>
    public interface IRunable
    {
        /// <summary>
        /// Запустить выполнение
        /// </summary>
        void StartRun();

        /// <summary>
        /// Запуск был выполнен
        /// </summary>
        event EventHandler Started;
        
        /// <summary>
        /// Выполнение закончено
        /// </summary>
        event EventHandler Stopped;

        /// <summary>
        /// Display name of the operation.
        /// </summary>
        string RunableName { get; }
    }
}

/*
 * Base for named-pipe WCF proxies that lazily builds one cached ChannelFactory and opens a fresh
 * channel per call. CallService creates the channel, invokes the delegate and always tries to
 * close the channel afterwards. Any exception goes to Abort, which throws the factory away so the
 * next call rebuilds it, then notifies the subclass through OnAbort. Without an exception from
 * OnAbort, callers get default values instead of errors.
 */
using System;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Xml;

namespace Browser.Infrastructure
{
	public abstract class AllatiaServiceProxy<T>
	{
		private readonly string _endpointName;
		/// <summary>
		/// Null until first use and again after Abort, which is how a failed factory gets rebuilt.
		/// </summary>
		private ChannelFactory<T> _channelFactory;

		protected AllatiaServiceProxy(string endpointName)
		{
			if( endpointName == null ) throw new ArgumentNullException( "endpointName" );

			_endpointName = endpointName;
		}

		private ChannelFactory<T> ChannelFactory
		{
			get
			{
				if( _channelFactory == null )
				{
					// Quotas and timeouts are raised well above WCF defaults so large payloads and
					// long-running operations do not fail; ReceiveTimeout is unlimited.
					_channelFactory = new ChannelFactory<T>(new NetNamedPipeBinding
						                                        {
							                                        MaxReceivedMessageSize = 2147483647,
									SendTimeout = TimeSpan.FromMinutes(30),
									ReceiveTimeout = TimeSpan.MaxValue,
									CloseTimeout = TimeSpan.FromMinutes(30),
									MaxBufferSize = 20000000,
									MaxBufferPoolSize = 20000000,
									ReaderQuotas = new XmlDictionaryReaderQuotas
									{
										MaxArrayLength = 200000000,
										MaxBytesPerRead = 20000000,
										MaxDepth = 20000000,
										MaxNameTableCharCount = 20000000,
										MaxStringContentLength = 20000000
									}
							                                        }, _endpointName);

					// Raise MaxItemsInObjectGraph on every operation so large series lists
					// are not limited by the serializer's default.
					foreach( var op in _channelFactory.Endpoint.Contract.Operations )
					{
						var dataContractBehavior = op.Behaviors.Find<DataContractSerializerOperationBehavior>() as DataContractSerializerOperationBehavior;
						if( dataContractBehavior != null )
						{
							dataContractBehavior.MaxItemsInObjectGraph = Int32.MaxValue;
						}
					}
				}

				return _channelFactory;
			}
		}

		/// <summary>
		/// On failure this returns default(T), null for an interface, after Abort has already run.
		/// The caller's delegate then fails on that null and the second Abort returns early because
		/// the factory is already null, so OnAbort fires only once.
		/// </summary>
		protected T CreateServiceChannel()
		{
			try
			{
				var channel = ChannelFactory.CreateChannel();

				((IContextChannel)channel).OperationTimeout = TimeSpan.MaxValue;

				return channel;
			}
			catch(Exception exception)
			{
				Abort(exception);

				return default(T);
			}
		}

		protected abstract void OnAbort(Exception ex);

		/// <summary>
		/// The null check means OnAbort is skipped when no factory exists, for example when the
		/// factory constructor itself threw.
		/// </summary>
		protected void Abort(Exception ex)
		{
			if( _channelFactory == null ) return;

			// Abort, not Close, so a faulted factory is torn down without waiting on CloseTimeout.
			_channelFactory.Abort();
			_channelFactory = null;

			OnAbort(ex);
		}

		/// <summary>
		/// cobj is declared outside try so the finally block can close the channel even when the
		/// delegate throws.
		/// </summary>
		protected R CallService<R>(Func<T, R> invokeHandler)
		{
			ICommunicationObject cobj = null;

			try
			{
				var serviceChannel = CreateServiceChannel();

				cobj = serviceChannel as ICommunicationObject;

				return invokeHandler.Invoke(serviceChannel);
			}
			catch (Exception ex)
			{
				Abort(ex);

				return default(R);
			}
			finally
			{
				CloseServiceChannel(cobj);
			}
		}

		protected void CallService(Action<T> invokeHandler)
		{
			ICommunicationObject cobj = null;

			try
			{
				var serviceChannel = CreateServiceChannel();

				cobj = serviceChannel as ICommunicationObject;

				invokeHandler.Invoke(serviceChannel);
			}
			catch (Exception exception)
			{
				Abort(exception);
			}
			finally
			{
				CloseServiceChannel(cobj);
			}
		}

		/// <summary>
		/// Faulted channels are not closed because Close would throw on them; if Close fails for
		/// another reason the channel is aborted instead.
		/// </summary>
		private static void CloseServiceChannel(ICommunicationObject cobj)
		{
			if (cobj != null)
			{
				try
				{
					if (cobj.State != CommunicationState.Faulted)
					{
						cobj.Close();
					}
				}
				catch
				{
					cobj.Abort();
				}
			}
		}
	}
}
